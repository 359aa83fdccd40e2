/*
 * Pairs a product's full type name with the license key to save for it.
 */
namespace SaveKeyWinApp
{
    public struct ProductInfo
    {
        public string typeFullName;
        public string licenseKey;
    }
}
