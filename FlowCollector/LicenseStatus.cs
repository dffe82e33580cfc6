/// <summary>The outcome of LicenseValidator's checks of loaded activation data; OK is 0.</summary>
internal enum LicenseStatus
{
    OK,
    ProductsDontMatch,
    InvalidExpiryDate,
    InvalidDaysOfUse,
    InvalidIntervalOfUse
}
