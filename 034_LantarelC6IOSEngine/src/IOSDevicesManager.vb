' Loads device definitions for this site from the configuration database and adds one IOSDevice
' per record to the inherited Devices collection, keyed by device ID. A missing result set stops
' loading. An empty one is reported, but loading still goes ahead.
Imports Lantarel.C6.DBIL
Imports Lantarel.C6.Messages


Public Class IOSDevicesManager
  Inherits IOCore.IOSDevicesManagerBase

  Private mParent As IOSMain

  <DebuggerStepThrough()> _
 Friend Sub New(ByVal parent As IOSMain)
    MyBase.New(parent)
    mParent = parent
  End Sub


  Protected Overrides Sub LoadDefinitions()

    Dim records As IDictionary(Of Integer, ConfigIO6Device)
    records = mParent.DBIL.CedarDBConfig.GetIOS6DeviceRecords(mParent.SiteID)

    If records Is Nothing Then
      MessageRaising.RaiseMessage(SeverityLevel.ERR_SYSTEM_ERROR, "C6IOS-0001", "Could not load devices from the configuration")
      Return
    End If

    If records.Count = 0 Then
      MessageRaising.RaiseMessage(SeverityLevel.ERR_SYSTEM_ERROR, "C6IOS-0002", "No devices are defined in the configuration")
    End If

    ' There is no per-record Try here, so an exception from building or adding a device leaves
    ' LoadDefinitions.
    For Each currentConfig As ConfigIO6Device In records.Values
      Dim newDevice As New IOSDevice(mParent, currentConfig)
      Devices.Add(newDevice.DeviceID, newDevice)
    Next 'each config

  End Sub

  ''' <summary>
  ''' Re-declared Protected Friend so other code in this assembly can call the base setter.
  ''' </summary>
  Protected Friend Overloads Sub SetIsClockSetAllowed(ByVal value As Boolean)
    MyBase.SetIsClockSetAllowed(value)
  End Sub

End Class
