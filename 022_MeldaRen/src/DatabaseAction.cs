/*
 * Names the three modes a database wizard page can run in.
 */
namespace MeldaRen
{
    public enum DatabaseAction : int
    {
        OpenSpeedDatabase = 0,
        NewSpeedDatabase = 1,
        OpenAvlsData = 2,
    }
}
