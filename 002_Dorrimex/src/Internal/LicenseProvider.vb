Imports System
Imports System.Security.Cryptography
Imports System.Web
Imports System.IO
Imports System.ComponentModel
Imports System.Security
Imports System.Collections
Imports System.Collections.Specialized
Imports System.Globalization

Namespace Internal
#Region " Server LicenseProvider "
''' <summary>
''' This is the main LicenseProvider hosted in machine without VisualStudio.NET.
''' </summary>
''' <remarks>The license file should be placed under {Application Directory}\bin\{full name of the licensed type}.lic</remarks>
Public Class ServerLicenseProvider
	Inherits LicenseProvider
	''' <summary>Specifies the ServerLicenseCollector that is used to
	'''  "collect" the licenses</summary>
	''' <remarks>
	''' Note: this variable is declared static so that you ONLY
	''' collect one respective version of each license file.</remarks>
	Private Shared ReadOnly LicenseCollector As New ServerLicenseCollector

	' At a minimum, you should override the
	' "CreateLicense" and "GetLicense"  method to
	' create an instance of your License
	' object and to retrieve the license key
	' in whatever fashion is appropriate.
#Region "Creating a License "

	''' <summary>
	''' Create a new Instance of ServerLicense
	''' </summary>
	''' <param name="type"></param>
	''' <param name="key"></param>
	''' <returns></returns>
	''' <remarks>
	''' You only have to overwrite this method for your specific license object
	''' </remarks>
	Protected Overridable Function CreateLicense(ByVal type As Type, ByVal key As String) As ServerLicense
		' If you have a custom license object,
		' overload this method to provide
		' it's instance here.
		Return New ServerLicense(type, key)
	End Function ' CreateLicense

	''' <summary>
	''' Create an Empty Instance of ServerLicense
	''' </summary>
	''' <param name="type"></param>
	''' <returns></returns>
	''' <remarks>
	''' You only have to overwrite this method for your specific license object
	''' </remarks>
	Protected Overridable Function CreateEmptyLicense(ByVal type As Type) As ServerLicense
		' If you have a custom license object,
		' overload this method to provide
		' it's instance here.
		Return New ServerLicense(type, String.Empty)
	End Function ' CreateEmptyLicense

#End Region

	' At the very least, you should
	'  override this method  To locate the
	'   license Key in any (appropriate) way.
#Region "Retrieving the License"

	''' <summary>
	''' Gets the license with the specified type and publicKey
	''' </summary>
	Public Overrides Function GetLicense(ByVal context As LicenseContext, ByVal type As Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As License

		Dim errorMessage As String
		Dim license As ServerLicense

		' If you're designing, just provide an empty
		' license so the designer error will be thrown
		' when your control is compiled

		If (context.UsageMode = LicenseUsageMode.Designtime) Then
			' Create an empty license for this DESIGNTIME license
			license = CreateEmptyLicense(type)
		Else
			' See if a license was already found for this client
			license = LicenseCollector.GetLicense(type)

			If (license Is Nothing) Then
				' If not, then look for it and protect it

				' If you want, you can alternatively
				' provide the context and nesting calling
				' hierarchy here to see if you specifically
				' want to provide a license or throw an
				' exception for this particalar case.
				' For this sample, we'll let it throw an
				' exception specifying what is "missing".

				Dim licenseData As String = GetLicenseData(type)
				If Not (licenseData Is Nothing) AndAlso licenseData.Length <> 0 Then

					' See if the text is a valid key
					' for the specified controland
					' create a new license object.

					If (ValidateLicenseData(type, licenseData)) Then
						' Create the new license object
						Dim newLicense As ServerLicense = CreateLicense(type, licenseData)

						' Now check for a valid object

						' As the writers of the licensing object,
						' they know best how to check their license
						' object.

						' If everything checks, then "collect" it

						If ValidateLicense(newLicense, errorMessage) Then
							' We have a valid object
							' so "collect" it, so we
							' are initialized only once.

							license = newLicense
							LicenseCollector.AddLicense(type, license)
						End If
					End If
				End If
			ElseIf Not (ValidateLicense(license, errorMessage)) Then
				' a license was found, however, some state of
				' the found license has expired.

				license = Nothing

				' Nope, we just don't want to allow this
				' old license file to run. If they're smart
				' that they will delete the old version!
			End If
		End If

		' Throw a license exception from
		'    the Design or the Exectution time license request.
		'    User's will especially like the ErrorMessage

		If allowExceptions And (license Is Nothing) Then
			If errorMessage = String.Empty Then
				Throw New LicenseException(type)
			End If
			Throw New LicenseException(type, instance, errorMessage)
		End If

		Return license
	End Function ' GetLicense

#End Region


	' EXTRA METHODS 
	' =======================================

#Region " Server License Functions "

	''' <summary>
	''' Get License Data for the given type
	''' </summary>
	Protected Overridable Function GetLicenseData(ByVal type As Type) As String
		Dim licenseDataStream As Stream

		Dim licenseData As String

		Try
			' Get the Key to use it
			licenseDataStream = GetLicenseDataStream(type)

			If licenseDataStream IsNot Nothing Then
				With New StreamReader(licenseDataStream)
					licenseData = .ReadLine()
				End With
			End If
		Catch ex As Exception
			' Errors while opening or reading the
			' license file simply leave no license data.
		Finally
			If licenseDataStream IsNot Nothing Then
				licenseDataStream.Close()
				licenseDataStream = Nothing
			End If
		End Try

		Return licenseData
	End Function ' GetLicenseData

	Protected Overridable Function GetLicenseDataStream(ByVal type As Type) As Stream

		Dim licenseFileName As String = "~/bin/" & type.FullName & ".lic"

		Dim licensePath As String = Nothing

		Try
			licensePath = HttpContext.Current.Server.MapPath(licenseFileName)

			If Not File.Exists(licensePath) Then
				licensePath = Nothing
			End If
		Catch ex As Exception

		End Try

		If licensePath IsNot Nothing Then
			Return New FileStream(licensePath, FileMode.Open, FileAccess.Read, FileShare.Read)
		End If

		Return Nothing
	End Function ' GetLicenseDataStream

	''' <summary>
	''' Gets whether the license is valid
	''' </summary>
	Protected Overridable Function ValidateLicense(ByVal license As ServerLicense, ByRef errorMessage As String) As Boolean

		errorMessage = Nothing

		Return True
	End Function

	''' <summary>
	''' Checks wheter licenseData is valid
	''' </summary>
	''' <param name="type"></param>
	''' <param name="licenseData"></param>
	''' <returns></returns>
	Protected Overridable Function ValidateLicenseData(ByVal type As Type, ByVal licenseData As String) As Boolean

		Dim validKey As String = type.FullName + " is licensed."
		Return String.Compare(validKey, licenseData, True, CultureInfo.InvariantCulture) = 0

	End Function ' ValidateLicenseData

#End Region

#Region " Server License Collector "
	''' <summary>
	''' Collect a list of licenses, one for each licensed type.
	''' </summary>
	Private Class ServerLicenseCollector

		' Specifies the Hashtable that collects
		' the License objects.
		Private _collectedLicenses As IDictionary

		Public Sub New()
			' Instantiate the collector to a 
			' HyrbidDictionary, optimized to contain
			' a smaller number of images. 
			_collectedLicenses = New HybridDictionary()
		End Sub ' New

		''' <summary>
		''' Adds a license for a control type.
		''' </summary>
		Public Sub AddLicense(ByVal objectType As Type, ByVal license As ServerLicense)
			If objectType Is Nothing Then
				Throw New ArgumentNullException("objectType")
			End If
			If license Is Nothing Then
				Throw New ArgumentNullException("objectType" _
				)
			End If

			_collectedLicenses(objectType) = license
		End Sub ' AddLicense

		''' <summary>
		''' Gets a license for the given type
		''' </summary>
		Public Function GetLicense(ByVal objectType As Type) As ServerLicense
			If objectType Is Nothing Then
				Throw New ArgumentNullException("objectType")
			End If

			' Validate we even have any collected 
			' licenses before we return a specific one!
			If _collectedLicenses.Count = 0 Then
				Return Nothing
			End If

			Return CType(_collectedLicenses(objectType), ServerLicense)
		End Function ' GetLicense

		''' <summary>
		''' Removes a license from our collection.
		''' </summary>
		''' <param name="objectType"></param>
		Public Sub RemoveLicense(ByVal objectType As Type)
			If objectType Is Nothing Then
				Throw New ArgumentNullException("objectType")
			End If
			_collectedLicenses.Remove(objectType)
		End Sub ' RemoveLicense


	End Class

#End Region

End Class
#End Region

#Region " ServerLicense "
''' <summary>
''' Defines the main license class to be created when a valid license is
'''   found.</summary>

Public Class ServerLicense
	Inherits License

	' Specifies the Type for this license
	Private _type As Type

	' Specifies the Key for this license
	Private _key As String

	''' <summary>
	''' Creates a license for the specified type and key.</summary>
	Public Sub New(ByVal type As Type, ByVal key As String)
		_type = type
		_key = key
	End Sub

	''' <summary>
	''' Gets the key </summary>
	Public Overrides ReadOnly Property LicenseKey() As String
		Get
			Return _key
		End Get
	End Property

	''' <summary>
	''' Gets the type </summary>
	Public ReadOnly Property LicensedType() As Type
		Get
			Return _type
		End Get
	End Property

	''' <summary>
	'''  Disposes the license</summary>
	Public Overrides Sub Dispose()
		' If Your License object has connection
		' to sql server do the clean work here
	End Sub ' Dispose

End Class
#End Region
End Namespace
