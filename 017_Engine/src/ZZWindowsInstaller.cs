/*
 * Looks up details of an installed Windows Installer product, given its upgrade code, through the
 * late-bound "WindowsInstaller.Installer" COM automation object. The public entry point resolves
 * the upgrade code to its first related product code, then asks the installer for one property of
 * that product. The two private lookups each build their own installer when handed null, so either
 * can also be called alone. Each lookup catches every exception, raises an error message under its
 * own code and returns an empty string.
 */
using System;
using Lantarel.C6.Messages;

internal static class ZZWindowsInstaller
{
    internal static string GetProductInfoForUpgradeCode(string strUpgradeCode, ProductInfoEnum lngProductInfo, string defaultText = "")
    {
        // Passing null makes the private overload create the installer itself.
        string returnValue = GetProductInfoForUpgradeCode(null, strUpgradeCode, lngProductInfo);
        // An empty result covers both "no related product installed" and a lookup that failed and
        // already raised its error message.
        if (string.IsNullOrEmpty(returnValue))
            return defaultText;
        return returnValue;
    }

    private static string GetProductInfoForUpgradeCode(dynamic objInstaller, string strUpgradeCode, ProductInfoEnum lngProductInfo)
    {
        string returnValue = "";
        bool blnDisposeObjInstaller = false;
        string strProductCode = "";

        try
        {
            if (objInstaller == null)
            {
                Type installerType = Type.GetTypeFromProgID("WindowsInstaller.Installer");
                objInstaller = Activator.CreateInstance(installerType);
                blnDisposeObjInstaller = true;
            }

            // With the first-only flag set, this holds a single product code and never a
            // comma-separated list.
            returnValue = FindProductCodesForUpgradeCode(objInstaller, strUpgradeCode, true);
            if (!string.IsNullOrEmpty(returnValue))
            {
                // Reuses the installer built above, so the second lookup does not create another
                // one.
                strProductCode = GetProductInfo(objInstaller, returnValue, lngProductInfo);
            }

            // Clears only a reference this method created; an installer passed in by the caller is
            // left untouched.
            if (blnDisposeObjInstaller)
                objInstaller = null;
            return strProductCode;
        }
        catch (Exception ex)
        {
            MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0214", "Cannot get installed product information for '" + strUpgradeCode + "', " + lngProductInfo.ToString(), new string[] { ex.Message });
            return "";
        }
    }

    private static string FindProductCodesForUpgradeCode(dynamic objInstaller, string strUpgradeCode, bool blnReturnFirstProductCodeOnly)
    {
        bool blnDisposeObjInstaller = false;
        dynamic objProductCodes = null;
        string returnValue = "";

        try
        {
            if (objInstaller == null)
            {
                Type installerType = Type.GetTypeFromProgID("WindowsInstaller.Installer");
                objInstaller = Activator.CreateInstance(installerType);
                blnDisposeObjInstaller = true;
            }

            // RelatedProducts yields the product codes of every installed product that shares this
            // upgrade code.
            objProductCodes = objInstaller.RelatedProducts(strUpgradeCode);
            if (blnDisposeObjInstaller)
            {
                objInstaller = null;
            }

            foreach (var strProductCode in objProductCodes)
            {
                // Null entries are skipped so they neither add a separator nor stop the first-only
                // search.
                if (strProductCode != null)
                {
                    // Without the first-only flag, the codes are joined by commas, for example
                    // "A,B".
                    if (returnValue.Length != 0)
                        returnValue += ",";
                    returnValue += strProductCode.ToString();
                    if (blnReturnFirstProductCodeOnly)
                        break;
                }
            }

            return returnValue;
        }
        catch (Exception ex)
        {
            MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0215", "Cannot get installed product code for '" + strUpgradeCode + "'", new string[] { ex.Message });
            return "";
        }
    }

    private static string GetProductInfo(dynamic objInstaller, string strProductCode, ProductInfoEnum lngProductInfo)
    {
        bool blnDisposeObjInstaller = false;
        string returnValue = "";

        try
        {
            if (objInstaller == null)
            {
                Type installerType = Type.GetTypeFromProgID("WindowsInstaller.Installer");
                objInstaller = Activator.CreateInstance(installerType);
                blnDisposeObjInstaller = true;
            }

            // Enum values not listed here leave the result empty without raising any message.
            switch (lngProductInfo)
            {
                case ProductInfoEnum.InstalledProductName:
                    {
                        dynamic objProductInfo = objInstaller.ProductInfo(strProductCode, "InstalledProductName");
                        if (objProductInfo != null)
                            returnValue = (string)objProductInfo;
                        break;
                    }

                case ProductInfoEnum.InstallDate:
                    {
                        dynamic objProductInfo = objInstaller.ProductInfo(strProductCode, "InstallDate");
                        if (objProductInfo != null)
                            returnValue = (string)objProductInfo;
                        // If the value does not parse as an integer, the raw text is returned
                        // unchanged.
                        if (int.TryParse(returnValue, out int intTemp))
                            returnValue = string.Format("{0:0000-00-00}", intTemp);
                        break;
                    }
            }

            if (blnDisposeObjInstaller)
            {
                objInstaller = null;
            }

            return returnValue;
        }
        catch (Exception ex)
        {
            MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0216", "Cannot get installed product information for '" + strProductCode + "', " + lngProductInfo.ToString(), new string[] { ex.Message });
            return "";
        }
    }

    internal enum ProductInfoEnum
    {
        /// <summary>
        /// Numbering starts at 1, so the default value 0 matches neither case in GetProductInfo.
        /// </summary>
        InstalledProductName = 1,
        InstallDate,
    }
}
