' Stores named settings as Param elements under a rec root element of an XmlDocument, and reads
' them back as strings, dates or unsigned integers. Writers call addParam on a document whose root
' already exists. The typed readers go through readStringParam and then convert its text,
' returning False with a default value when lookup or conversion fails.
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Reflection


Module XMLManagement

	' NE PAS OUBLIER DE MODIFIER 'RegVersion' dans la DB lors du changement du fichier inject.exe !!!
	Friend Const s_rootTag As String = "rec"
	Friend Const s_graceExpiryTag As String = "graceExpiry"
	Friend Const s_expiryTag As String = "expiry"
	Friend Const s_dateSavedTag As String = "dateSaved"
	Friend Const s_dateCreateTag As String = "dateCreated"
	Friend Const s_serialTag As String = "serialNumber"
	Friend Const s_manufTag As String = "manufacturer"
	Friend Const s_IPNTag As String = "IPN"
	Friend Const s_InstallDateTag As String = "InstallDate"
	Friend Const s_InstallMethodTag As String = "InstallType"
	Friend Const s_CLIPVersionTag As String = "CLIPVersion"
	Friend Const s_RegVersionTag As String = "RegVersion"
	Friend Const s_EULAcheckSumTag As String = "EULAChecksum"
	Friend Const s_ChecksumTagV0 As String = "Checksum"
	Friend Const s_ChecksumTagV1 As String = "ChecksumV1"
	Friend Const s_VersionTag As String = "Version"
	Friend Const s_NbLaunchTag As String = "NbLaunch"
	Friend Const s_ParamTag As String = "Param"
	Friend Const s_ValueTag As String = "value"
	Friend Const s_NameTag As String = "name"

	Friend Const s_ParamXPath As String = "/rec/Param"
	Friend Const s_ValueXPath As String = "/@value"

	''' <summary>
	''' The document must already have a root element. Names are not checked for duplicates, so
	''' adding one twice leaves two elements, and lookups return the first in document order.
	''' </summary>
	Friend Sub addParam(ByVal name As String, ByVal value As String, ByVal doc As System.Xml.XmlDocument)

		Dim elem As XmlElement = doc.CreateElement(s_ParamTag)

		elem.SetAttribute(s_NameTag, name)
		elem.SetAttribute(s_ValueTag, value)

		doc.DocumentElement.AppendChild(elem)
	End Sub

	Friend Function readDateParam(ByVal name As String, ByRef dest As Date, ByVal doc As System.Xml.XmlDocument) As Boolean

		Dim isOK As Boolean = False
		' This resets dest to the default Date, so a missing parameter leaves that value;
		' otherwise the result is whatever parseDateString reports.
		dest = Nothing
		Dim s As String = Nothing
		If readStringParam(name, s, doc) Then
			isOK = dateManagement.parseDateString(s, dest)
		End If

		Return isOK
	End Function

	Friend Function readUIntParam(ByVal name As String, ByRef dest As UInteger, ByVal doc As System.Xml.XmlDocument) As Boolean
		Dim isOK As Boolean = False
		dest = 0
		Dim src As String = Nothing
		If readStringParam(name, src, doc) Then
			Try
				' Empty, non-numeric, negative or over-UInteger.MaxValue text throws here; the
				' exception is logged, and the function returns False with dest at 0.
				dest = Convert.ToUInt32(src)
				isOK = True
			Catch ex As Exception
				logException(ex, "CRegistrationRecord::readUIntParam")
			End Try
		End If

		Return isOK
	End Function

	Friend Function readStringParam(ByVal name As String, ByRef value As String, ByVal doc As System.Xml.XmlDocument) As Boolean
		Dim l_found As Boolean
		value = Nothing
		' For name "IPN" the query is /rec/Param[@name='IPN']/@value, which selects the attribute
		' node, so InnerText is its text. The absolute path matches only when the root element is
		' rec.
		Dim node As XmlNode = doc.SelectSingleNode(s_ParamXPath & "[@" & s_NameTag & "='" & name & "']" & s_ValueXPath)

		If node Is Nothing Then
			logError("tag with name {0} not found", name)
		Else
			value = node.InnerText
			l_found = True
		End If
		Return l_found
	End Function

End Module
