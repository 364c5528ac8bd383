/*
 * Declares a one-method contract, AktualisiereListboxen, with no arguments and no result.
 */
namespace EdmManagerTabProjekt
{
    public interface IKannListboxenAktualisieren
    {
        void AktualisiereListboxen();
    }
}
