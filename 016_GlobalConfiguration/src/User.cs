/*
 * Lists the values that ConfigPfade.aktuellerAnwender can be set to.
 */
namespace GlobalConfiguration
{
    public enum User
    {
        BrameRel,
        ZENLELIN,
        LANROVIA
    }
}
