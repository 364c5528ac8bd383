namespace MessenPP
{
    public interface IPP
    {
        void export(string filename, DatenModell.MessProjekt data);
    }
}
