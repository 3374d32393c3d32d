/*
 * Holds a session's consent and its user, license, product and environment data, and normalizes
 * consent on every assignment. The copy constructor builds new instances of each nested data
 * object field by field. The session can therefore edit or consent-strip a copy without touching
 * the configuration it came from. Nested objects that are null stay null in the copy.
 */
using Cydavio.Telemetry.DataContracts;
using Cydavio.Telemetry.Client.CSharp.Extensions;

namespace Cydavio.Telemetry.Client.CSharp.Models
{
  public class TelemetrySessionConfiguration
  {
    private Consent _consent;

    /// <summary>
    /// Any non-empty consent always includes Product; None stays None, and NotYetAsked becomes None.
    /// </summary>
    public Consent Consent
    {
      get => _consent;
      set
      {
        // The NotYetAsked check runs before the Product check, so a value that carries NotYetAsked
        // alongside other flags collapses to None rather than gaining Product.
        if (value.HasFlag(Consent.NotYetAsked)) value = Consent.None; // unanswered is no consent
        if (value.Any() && !value.HasFlag(Consent.Product)) value = value | Consent.Product;
        _consent = value;
      }
    }

    /// <summary>
    /// These nested objects are mutable references that are shared by whoever holds this instance.
    /// Only the copy constructor detaches them.
    /// </summary>
    public UserData UserData { get; set; }
    public LicenseData LicenseData { get; set; }
    public ProductData ProductData { get; set; }
    public EnvironmentData EnvironmentData { get; set; }

    public TelemetrySessionConfiguration()
    {
    }

    /// <summary>
    /// Consent is copied through the setter, so the copy is normalized again. Any property of these
    /// data classes that is not listed below is dropped from the copy.
    /// </summary>
    public TelemetrySessionConfiguration(TelemetrySessionConfiguration other)
    {
      Consent = other.Consent;
      if (other.UserData != null)
        UserData = new UserData
        {
          Id = other.UserData.Id,
          IsSignedIn = other.UserData.IsSignedIn,
          LanguageCode = other.UserData.LanguageCode
        };

      if (other.LicenseData != null)
        LicenseData = new LicenseData
        {
          Id = other.LicenseData.Id,
          Key = other.LicenseData.Key,
          IsTrial = other.LicenseData.IsTrial,
          IsExpiring = other.LicenseData.IsExpiring,
          Designation = other.LicenseData.Designation,
          CustomerType = other.LicenseData.CustomerType
        };

      if (other.ProductData != null)
        ProductData = new ProductData
        {
          Id = other.ProductData.Id,
          Version = other.ProductData.Version,
          Edition = other.ProductData.Edition,
          Build = other.ProductData.Build,
          BuildDate = other.ProductData.BuildDate,
          ReleaseDate = other.ProductData.ReleaseDate,
          Architecture = other.ProductData.Architecture
        };

      if (other.EnvironmentData != null)
        EnvironmentData = new EnvironmentData
        {
          OsName = other.EnvironmentData.OsName,
          OsVersion = other.EnvironmentData.OsVersion,
          OsLanguageCode = other.EnvironmentData.OsLanguageCode,
          ExcelEdition = other.EnvironmentData.ExcelEdition,
          ExcelVersion = other.EnvironmentData.ExcelVersion,
          CpuVendor = other.EnvironmentData.CpuVendor,
          CpuModel = other.EnvironmentData.CpuModel,
          CpuArchitecture = other.EnvironmentData.CpuArchitecture,
          CpuCores = other.EnvironmentData.CpuCores,
          DeviceMemory = other.EnvironmentData.DeviceMemory,
          DeviceModel = other.EnvironmentData.DeviceModel,
          DeviceVendor = other.EnvironmentData.DeviceVendor,
          DeviceId = other.EnvironmentData.DeviceId
        };
    }
  }
}
