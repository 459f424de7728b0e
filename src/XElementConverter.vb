' Two WPF value converters turn XML into display values. The first parses the bound value's text
' as XML and takes the child element named by the converter parameter. For some parameter names it
' replaces that text with a looked-up record, a room label from a query, the AbtNameLang column of
' a matching row, or a mailto Uri. The second reads an attribute, named by the parameter, from a
' bound XElement. Both return an empty string when an exception is thrown, and neither converts
' back.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Xml.Linq
Imports TORTERIO.BLL
Imports TORTERIO.XMLStructure

Public Class XElementConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Try
            ' This throws when the value is not well-formed XML or has no child of that name, and
            ' the catch then yields "".
            Dim elementValue As String = XElement.Parse(value.ToString).Element(CStr(parameter)).Value
            Select Case CStr(parameter)
                Case "LiegID"
                    Return FMLiegenschaftsLayer.GetLiegDaten(XMLProject.ActiveProject.GetDataSource(My.Settings.DataSource), elementValue, False, False)
                Case "ObjID"
                    Return FMObjektLayer.GetObjektDaten(XMLProject.ActiveProject.GetDataSource(My.Settings.DataSource), elementValue, False)
                Case "raum"
                    ' Doubling single quotes escapes the key inside the SQL literal. The query
                    ' prefers a non-empty TUERSNR, then a non-empty RAUMBUCHNUMMER, and otherwise
                    ' returns the RKV_ID itself.
                    Return XMLProject.ActiveProject.GetDataSource(My.Settings.DataSource).GetValue("SELECT case when TUERSNR<>'' then TUERSNR else case when RAUMBUCHNUMMER<>'' then RAUMBUCHNUMMER else RKV_ID end end FROM QRR_RAUM WHERE RKV_ID='" & elementValue.Replace("'", "''") & "'")
                Case "oekurz"
                    Dim dr As DataRow = FMCommon.GetDSTbyShortName(XMLProject.ActiveProject.GetDataSource(My.Settings.DataSource), elementValue)
                    ' With no matching row, control leaves the Select and the raw element text is
                    ' returned.
                    If dr IsNot Nothing Then
                        Return dr("AbtNameLang").ToString
                    End If
                Case "email"
                    ' For any other target type the plain address text is returned.
                    If targetType Is GetType(Uri) Then
                        Return New Uri($"mailto:{elementValue}")
                    End If
            End Select
            Return elementValue
        Catch ex As Exception

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns Nothing, so bindings using this converter are meant to be one-way.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class

Public Class XAttributeConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Any other value or parameter type gives "", as does a missing attribute, which throws
        ' and is caught below.
        If TypeOf value Is XElement AndAlso TypeOf parameter Is String Then
            Try
                Dim xe As XElement = value
                Return xe.Attribute(CStr(parameter)).Value
            Catch ex As Exception

            End Try
        End If
        Return ""
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
