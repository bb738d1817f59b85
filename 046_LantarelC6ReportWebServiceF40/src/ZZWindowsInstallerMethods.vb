' Looks up an installed Windows Installer product through msi.dll by its upgrade code. It first
' enumerates a related product code, then queries that product's installed name or version string.
' The public functions chain these two steps, and each native call returns a Win32 error code. Any
' nonzero code is wrapped in a Win32Exception, which becomes the inner exception of a general
' Exception naming the code that failed.
Imports System.ComponentModel
Imports System.Text

Friend Class ZZWindowsInstallerMethods
    Private Const ERROR_SUCCESS As Integer = 0
    Private Const ERROR_BAD_CONFIGURATION As Integer = 1610
    Private Const ERROR_UNKNOWN_PROPERTY As Integer = 1608
    Private Const ERROR_INVALID_PARAMETER As Integer = 87
    Private Const ERROR_NO_MORE_ITEMS As Integer = 259
    Private Const ERROR_NOT_ENOUGH_MEMORY As Integer = 8
    Private Const ERROR_MORE_DATA As Integer = 234
    Private Const ERROR_UNKNOWN_PRODUCT As Integer = 1605

    ''' <summary>
    ''' MSI property names passed to MsiGetProductInfoW, each given an explicit trailing null
    ''' character.
    ''' </summary>
    Private Const INSTALLPROPERTY_VERSIONSTRING As String = "VersionString" & Chr(0)
    Private Const INSTALLPROPERTY_PRODUCTNAME As String = "ProductName" & Chr(0)
    Private Const INSTALLPROPERTY_INSTALLEDPRODUCTNAME As String = "InstalledProductName" & Chr(0)
#Region "Windows Api Declarations"
    ' https://msdn.microsoft.com/library/windows/desktop/aa372388(v=vs.85).aspx
    Private Declare Unicode Function APIMsiEnumRelatedProducts Lib "msi.dll" Alias "MsiEnumRelatedProductsW" (
        ByVal upgradeCodeGuid As String,
        ByVal reserved As Integer,
        ByVal index As Integer, ByVal productCodeGuid As StringBuilder
        ) As Integer

    ' https://msdn.microsoft.com/library/windows/desktop/aa369770(v=vs.85).aspx
    Private Declare Unicode Function APIMsiGetProductInfo Lib "msi.dll" Alias "MsiGetProductInfoW" (
        ByVal productCodeGuid As String,
        ByVal propertyName As String, ByVal valueBuffer As StringBuilder, ByRef len As Integer
        ) As Integer
#End Region
    ''' <summary>
    ''' Private constructor keeps the class from being instantiated; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Errors from either the product-code lookup or the name query propagate unchanged to the
    ''' caller.
    ''' </summary>
    Public Shared Function GetInstalledProductName(ByVal upgradeCode As String) As String
        Dim productCode As String = GetProductCodeForUpgradeCode(upgradeCode)
        Return GetInstalledProductNameForProductCode(productCode)
    End Function
    Public Shared Function GetInstalledProductVersion(ByVal upgradeCode As String) As String
        Dim productCode As String = GetProductCodeForUpgradeCode(upgradeCode)
        Return GetInstalledProductVersionForProductCode(productCode)
    End Function

    ''' <summary>
    ''' Only index 0 is requested, so when several products share the upgrade code, the first one
    ''' MSI reports is returned. If none is installed, MSI returns ERROR_NO_MORE_ITEMS and the throw
    ''' branch runs.
    ''' </summary>
    Friend Shared Function GetProductCodeForUpgradeCode(ByVal upgradeCode As String) As String

        Dim index As Integer = 0
        Dim productCodeGuidLength As Integer = 39

        ' Thirty-nine spaces give the builder room for a 38-character braced GUID plus its null
        ' terminator.
        Dim productCodeGuid As New StringBuilder(New String(" "c, productCodeGuidLength))

        Dim ops As Integer = APIMsiEnumRelatedProducts(upgradeCode, 0, index, productCodeGuid)

        If ops = ERROR_SUCCESS Then
            Return productCodeGuid.ToString()
        Else
            ' Win32Exception turns the numeric code into its system message, which makes the
            ' failure reason readable.
            Dim ex As Win32Exception = New Win32Exception(ops)
            Throw New Exception(String.Format("Could not find installed product code for upgrade code {0}", upgradeCode), ex)
        End If

    End Function
    Friend Shared Function GetInstalledProductNameForProductCode(ByVal productCode As String) As String
        Const PRODUCTNAME_BUFFERSIZE As Integer = 1000
        ' Passed ByRef as the buffer size in characters; MSI writes the value's length back into
        ' it, and that length is not used afterwards.
        Dim productNameBufSize As Integer = PRODUCTNAME_BUFFERSIZE

        Dim productName As New StringBuilder(New String(" "c, productNameBufSize))

        ' If the name is longer than the buffer, MSI returns ERROR_MORE_DATA, which falls into the
        ' throw branch below.
        Dim ops As Integer = APIMsiGetProductInfo(
            productCode, INSTALLPROPERTY_INSTALLEDPRODUCTNAME, productName, productNameBufSize
            )

        If ops = ERROR_SUCCESS Then
            Return productName.ToString()
        Else
            Dim ex As Win32Exception = New Win32Exception(ops)
            Throw New Exception(
                String.Format("Could not find installed product name for product {0}", productCode), ex
            )
        End If
    End Function

    Friend Shared Function GetInstalledProductVersionForProductCode(ByVal productCode As String) As String
        Const VERSIONSTRING_BUFFERSIZE As Integer = 2000
        ' Same buffer protocol as the product-name query, with room for 2000 characters.
        Dim versionBufSize As Integer = VERSIONSTRING_BUFFERSIZE

        Dim versionString As New StringBuilder(New String(" "c, versionBufSize))

        Dim ops As Integer = APIMsiGetProductInfo(
            productCode, INSTALLPROPERTY_VERSIONSTRING, versionString, versionBufSize
            )

        If ops = ERROR_SUCCESS Then
            Return versionString.ToString()
        Else
            Dim ex As Win32Exception = New Win32Exception(ops)
            Throw New Exception(
                String.Format("Could not find installed product version for product {0}", productCode), ex
            )

        End If
    End Function

End Class
