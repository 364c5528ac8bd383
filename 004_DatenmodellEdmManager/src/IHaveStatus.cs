/*
 * Status contract; ProjektImpl's setter pushes Erledigt onto each direct child.
 */
namespace Datenmodell_EdmManager
{
    public interface IHaveStatus
    {
        AktuellerStatus Status { get; set; }
    }
}
