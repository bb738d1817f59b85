' Looks up one product through the Windows Installer COM automation object and stores its product
' code, install state and descriptive properties in read-only fields. The constructor maps the
' product to an upgrade code, asks the installer for related product codes, and keeps the first
' one. It then queries the state and properties for that code. The helpers report failures through
' MessageRaising rather than throwing, so affected fields end up empty or at their defaults.
Imports System

Namespace Lantarel.Common.General
    ''' <summary>
    ''' Accesses Windows Installer to get install information.
    ''' </summary>
    Public Class WindowsInstallerInfo

#Region "Constructor"

        Public Sub New(ByVal product As ProductEnum)
            Dim Upgradecode As String = ""
            ' Several ProductEnum names are aliases that share a value, so they select the same
            ' upgrade code. An unlisted value returns with every field left at its default.
            Select Case product
                Case ProductEnum.CommonFiles
                    Upgradecode = cWIUpgradeCode_CommonFiles
                Case ProductEnum.Cedar
                    Upgradecode = cWIUpgradeCode_Cedar
                Case ProductEnum.Breeze
                    Upgradecode = cWIUpgradeCode_Breeze
                Case ProductEnum.breez75X
                    Upgradecode = cWIUpgradeCode_breez75X
                Case ProductEnum.Cedar5
                    Upgradecode = cWIUpgradeCode_Cedar5
                Case Else
                    Return
            End Select

            Dim oWI As Object
            Try
                ' The object is created by ProgID and used late-bound, so its members are resolved
                ' at run time. If creation fails, the constructor reports the error and returns
                ' without setting any field.
                oWI = CreateObject("WindowsInstaller.Installer")
            Catch ex As Exception
                oWI = Nothing
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0039", "Can't create COM object WindowsInstaller.Installer.", ex.Message)
                Return
            End Try

            Dim prodcodes As System.Collections.Generic.List(Of String)
            Dim prodcode As String = ""

            ' The helper returns Nothing on failure and an empty list when no product is related,
            ' and in both cases ProductID becomes an empty string. When several codes come back,
            ' only the first is kept.
            prodcodes = FindProductCodesForUpgradeCode(oWI, Upgradecode)
            If Not prodcodes Is Nothing AndAlso prodcodes.Count > 0 Then
                prodcode = prodcodes(0)
            End If
            ' This must be assigned before the queries below, because GetProductState and
            ' GetProductInfo read ProductID rather than taking it as a parameter.
            ProductID = prodcode
            ' A failed state query yields msiInstallStateUnknown, which casts to
            ' InstallStateEnum.Unknown.
            ProductState = CType(GetProductState(oWI), InstallStateEnum)
            IsInstalled = ProductState = InstallStateEnum.Default OrElse ProductState = InstallStateEnum.Absent
            InstalledProductName = GetProductInfo(oWI, "InstalledProductName")
            InstallLocation = GetProductInfo(oWI, "InstallLocation")
            VersionString = GetProductInfo(oWI, "VersionString")
            Publisher = GetProductInfo(oWI, "Publisher")
            HelpLink = GetProductInfo(oWI, "HelpLink")
            HelpTelephone = GetProductInfo(oWI, "HelpTelephone")
            Dim InstallDateS As String = GetProductInfo(oWI, "InstallDate")
            If IsNumeric(InstallDateS) Then
                ' Formatting the integer with "0000-00-00" inserts hyphens after the fourth and
                ' sixth digits of an eight-digit value. A value that is not numeric leaves
                ' InstallDate as Nothing.
                InstallDate = CInt(InstallDateS).ToString("0000-00-00")
            End If
            ' Drops the reference to the COM object once all queries are done.
            oWI = Nothing

        End Sub

#End Region

#Region "Public Types"

        ''' <summary>
        ''' Enumeration of installation states.
        ''' </summary>
        Public Enum InstallStateEnum
            ''' <summary>
            ''' The integers match the like-named msiInstallState constants, so the result of
            ''' GetProductState can be cast directly to this enum.
            ''' </summary>
            BadConfig = -6
            InvalidArg = -2
            Unknown = -1
            Advertised = 1
            Absent = &H2
            [Default] = &H5
        End Enum

        ''' <summary>
        ''' Enumeration of products.
        ''' </summary>
        ''' <remarks>Add new products as needed.</remarks>
        Public Enum ProductEnum
            CommonFiles = 1
            Cedar = 2
            Breeze = 3
            breez75X = 4
            Cedar5 = 5
            ApplicationBreeze = Breeze
            QACert = Breeze
            PADEPEDRUtility = CommonFiles
            Cedar_7_5 = Cedar5
            CEMSBreeze = Breeze
            CommonCode = CommonFiles
            CetilWrapper = Cedar
            EmissionsReportingFramework = Breeze
        End Enum

#End Region

#Region "Public Fields"

        ''' <summary>
        ''' ReadOnly fields can be assigned only in the constructor, which is why every lookup
        ''' happens there.
        ''' </summary>
        Public ReadOnly ProductID As String
        Public ReadOnly IsInstalled As Boolean
        Public ReadOnly InstalledProductName As String
        Public ReadOnly InstallDate As String
        Public ReadOnly InstallLocation As String
        Public ReadOnly VersionString As String
        Public ReadOnly ProductState As InstallStateEnum
        Public ReadOnly Publisher As String
        Public ReadOnly HelpLink As String
        Public ReadOnly HelpTelephone As String

#End Region

#Region "Private and Protected Methods"

        Private Function GetProductInfo(ByVal wi As Object, ByVal key As String) As String
            Try
                ' This is a late-bound call keyed by the current ProductID. Any exception is
                ' reported and becomes an empty string.
                Return wi.ProductInfo(ProductID, key)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0040", String.Format("Can't read Installer.ProductInfo(""{0}"",""{1}"").", ProductID, key), ex.Message)
                Return ""
            End Try
        End Function

        Private Function GetProductState(ByVal wi As Object) As Integer
            Try
                Return wi.ProductState(ProductID)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0041", String.Format("Can't read Installer.ProductState(""{0}"").", ProductID), ex.Message)
                Return msiInstallStateUnknown
            End Try
        End Function

        Private Function FindProductCodesForUpgradeCode(ByVal wi As Object, ByVal upgradeCode As String) As Generic.List(Of String)
            Dim prods As Generic.List(Of String) = New Generic.List(Of String)
            Try
                Dim relatedProducts As Object = Nothing
                ' The returned collection is enumerated late-bound, and each product code is
                ' converted to a String.
                relatedProducts = wi.RelatedProducts(upgradeCode)
                For Each p As Object In relatedProducts
                    prods.Add(CStr(p))
                Next
            Catch ex As Exception
                ' Returning Nothing instead of a partial list tells the caller the query failed.
                prods = Nothing
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0062", String.Format("Can real Installer.RelatedProducts(""{0}"").", upgradeCode), ex.Message)
            End Try
            Return prods
        End Function

#End Region

#Region "Private Constants"

        ''' <summary>
        ''' These are integer install-state codes. GetProductState returns msiInstallStateUnknown
        ''' when its query fails.
        ''' </summary>
        Private Const msiInstallStateNotUsed As Integer = -7
        Private Const msiInstallStateBadConfig As Integer = -6
        Private Const msiInstallStateIncomplete As Integer = -5
        Private Const msiInstallStateSourceAbsent As Integer = -4
        Private Const msiInstallStateInvalidArg As Integer = -2
        Private Const msiInstallStateUnknown As Integer = -1
        Private Const msiInstallStateBroken As Integer = 0
        Private Const msiInstallStateAdvertised As Integer = 1
        Private Const msiInstallStateRemoved As Integer = 1
        Private Const msiInstallStateAbsent As Integer = 2
        Private Const msiInstallStateLocal As Integer = 3
        Private Const msiInstallStateSource As Integer = 4
        Private Const msiInstallStateDefault As Integer = 5

        Private Const cWIUpgradeCode_CommonFiles As String = "{735DE8F4-AB0D-11D6-A282-0050DA8379D9}"
        Private Const cWIUpgradeCode_Cedar As String = "{DBDFBF96-75FC-11D7-A330-0050DA8379D9}"
        Private Const cWIUpgradeCode_Breeze As String = "{A5DEC850-6F1E-461A-9FEA-660C3638B638}"
        Private Const cWIUpgradeCode_breez75X As String = "{7FC9C01D-0A4B-47D7-8551-3C2E28C546C3}"
        Private Const cWIUpgradeCode_Cedar5 As String = "{F596D504-00A5-4BE7-AFBC-A30830CE503C}"

#End Region

    End Class
End Namespace
