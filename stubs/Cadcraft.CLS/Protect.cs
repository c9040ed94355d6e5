// Stand-in for the licence library Cadcraft.CLS (Protect, Code.ValidResult), which can't be had here.
// Like a licence server that knows no key, it refuses every product: Validate never answers a licence.
namespace Cadcraft.CLS
{
    public static class Code
    {
        public enum ValidResult { Invalid, Std, Pro, Full }
    }

    public static class Protect
    {
        public static void RegisterProduct(string productName, string productKey, string productDescription, bool showDialog) { }

        public static void UnRegisterProduct(string productName) { }

        public static Code.ValidResult Validate(string productName)
        {
            return Code.ValidResult.Invalid;
        }

        public static void ShowLicenseInfo() { }
    }
}
