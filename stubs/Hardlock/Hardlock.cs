// Stand-in for the protection key (hardlock), a device that is not here: it always answers that no
// key is present.
namespace Hardlock
{
    public static class Key
    {
        public static bool IsPresent()
        {
            return false;
        }
    }
}
