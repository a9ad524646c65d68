/*
 * Groups one ShippingDtl with a list of Asset objects in a plain holder whose properties stay
 * settable.
 */
namespace AlbeRia
{
  using RenleTro.Zalrero.Core;
  using RenleTro.Zalrero.Core.Shipping;
  using System.Collections.Generic;

  public class AssetLoad
  {
    /// <summary>
    /// Stores both references as given, with no null checks, so callers share the same list
    /// instance.
    /// </summary>
    public AssetLoad(ShippingDtl shipDtl, List<Asset> assets)
    {
      this.ShipDtl = shipDtl;
      this.Assets = assets;
    }

    public ShippingDtl ShipDtl { get; set; }
    public List<Asset> Assets { get; set; }
  }
}
