/*
 * Writes one "Health" XML element per health item, with attributes name, ash ("1" or "0"), an
 * optional ok flag, an optional value and timeout. The bool? overload maps null, true and false
 * onto the enum and forwards to the enum overload, so both produce the same element shape. The
 * caller owns the writer, which must be at a point where an element may start.
 */
using System;

using System.Xml;

/******************************************************************************//******************************************************************************/
/******************************************************************************//******************************************************************************/
/**********************************  Internal  ********************************//*********************************  Internal  ***********************************/

/******************************************************************************//******************************************************************************/
/******************************************************************************//******************************************************************************/

/**********************************  Internal  ********************************//*********************************  Internal  ***********************************/
internal class ZZCurrentHealthXmlMethods
{
    // //
    public enum HealthStatusEnum
    {
        NA = -1,
        NotHealthy = 0,
        Healthy = 1
    }

    // //
    internal static void WriteOneItem(XmlWriter xmlwriter, string itemName, bool affectsSiteHealth, HealthStatusEnum healthStatus, string itemValue, int expirationTimeout)
    {
        xmlwriter.WriteStartElement("Health");
        xmlwriter.WriteAttributeString("name", itemName);
        xmlwriter.WriteAttributeString("ash", (affectsSiteHealth) ? "1" : "0");
        // NA writes no ok attribute at all, and so does any value outside the three listed
        // members.
        switch (healthStatus)
        {
            case HealthStatusEnum.NA:  // do nothing
                break;
            case HealthStatusEnum.Healthy:
                xmlwriter.WriteAttributeString("ok", "1");
                break;
            case HealthStatusEnum.NotHealthy:
                xmlwriter.WriteAttributeString("ok", "0");
                break;
        }
        // A null or empty value leaves out the value attribute.
        if (!string.IsNullOrEmpty(itemValue))
            xmlwriter.WriteAttributeString("value", itemValue);
        // timeout is always written. Through the bool? overload it defaults to 0, giving
        // timeout="0".
        xmlwriter.WriteAttributeString("timeout", Convert.ToString(expirationTimeout));
        xmlwriter.WriteEndElement();
    }

    // //
    internal static void WriteOneItem(XmlWriter xmlwriter, string itemName, bool affectsSiteHealth, bool? isOk, string itemValue = null, int expirationTimeout = 0)
    {
        // For example, isOk null gives NA and no ok attribute, while isOk false gives NotHealthy
        // and ok="0".
        HealthStatusEnum enumValue = HealthStatusEnum.NA;
        if (isOk.HasValue)
            enumValue = (isOk.Value) ? HealthStatusEnum.Healthy : HealthStatusEnum.NotHealthy;
        WriteOneItem(xmlwriter, itemName, affectsSiteHealth, enumValue, itemValue, expirationTimeout);
    }
}
