Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

' ******************************************************************************************************
' *
' * Class:      clsInteropTools
' * File:       clsInteropTools.vb
' *
' * API:        Dieser API enthält Interop-Tools
' *
' ******************************************************************************************************
<ComVisible(False)>
Public Class clsInteropTools

    ' ******************************************************************************************************
    ' *
    ' * Method:     DataTable2XmlStr
    ' *
    ' * Purpose:    Converts a DataTable into an XML string
    ' *
    ' * Returns:    The XML string containing the data of the DataTable
    ' *
    ' * Parameters: dt           - DataTable with the data that should be stored in the XmlString
    ' *             intWriteMode - XmlWriteMode: DiffGram, IgnoreSchema, WriteSchema
    ' *
    ' ******************************************************************************************************
    Public Shared Function DataTable2XmlStr(dt As DataTable, Optional intWriteMode As XmlWriteMode = XmlWriteMode.IgnoreSchema) As String

        ' Errors, including a null dt, go to the error display instead of propagating; the caller
        ' then gets an empty string.
        Try
            Using oMemStream As New MemoryStream()
                ' WriteXml leaves the stream positioned at its end; StreamToString rewinds it
                ' before reading.
                dt.WriteXml(oMemStream, intWriteMode)
                Return StreamToString(oMemStream)
            End Using
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowError, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return ""
        End Try
    End Function

    ' ******************************************************************************************************
    ' *
    ' * Method:     .StreamToString
    ' *
    ' * Purpose:    Gets the contents of a stream in a string and returns this
    ' *             contens in a String.
    ' *
    ' * Returns:    The contents of the stream as String
    ' *
    ' * Parameters: memStream     - Stream that contains the XML data
    ' *             strRetOnError - String to return, when an error occurs
    ' *
    ' ******************************************************************************************************
    Public Shared Function StreamToString(memStream As MemoryStream, Optional strRetOnError As String = "") As String
        Dim strRet As String = ""

        Try
            ' Disposing the reader also closes memStream, so the caller cannot use the stream
            ' after this call.
            Using sr As New StreamReader(memStream)
                ' Without rewinding, ReadToEnd would start at the writer's end position and return
                ' an empty string.
                sr.BaseStream.Seek(0, SeekOrigin.Begin)
                strRet = sr.ReadToEnd()
            End Using
            Return strRet
        Catch ex As Exception
            ' Any failure, such as a null or already closed stream, yields strRetOnError instead
            ' of an exception.
            Return strRetOnError
        End Try
    End Function

    ' ******************************************************************************************************
    ' *
    ' * Method:     LoadObjFromXmlStr
    ' *
    ' * Purpose:    Loads the data from an Xml-String into the specified Object
    ' *
    ' * Returns:    Boolean : True
    ' *
    ' * Parameters: obj       - An Object, that can be serialized using a XmlSerializer
    ' *             xmlString - An XML-String
    ' *
    ' ******************************************************************************************************
    <ComVisible(False)>
    Public Shared Function LoadObjFromXmlStr(ByRef obj As Object, ByRef xmlString As String) As Boolean

        If obj Is Nothing Then Throw New ArgumentNullException("obj")
        ' The passed instance only supplies the runtime type; obj is then replaced by a new
        ' instance, not filled in.
        Dim xmlSerializer As New XmlSerializer(obj.GetType())

        Using xmlReader As New StringReader(xmlString)
            Try
                obj = xmlSerializer.Deserialize(xmlReader)
            Catch ex As InvalidOperationException
                Throw
            End Try
        End Using
        ' Only True is ever returned; malformed XML or an unsuitable type arrives as an exception.
        Return True

    End Function

    ' ******************************************************************************************************
    ' *
    ' * Method:     SaveObjToXmlStr
    ' *
    ' * Purpose:    Serializes the data from an Object into an xmlString
    ' *
    ' * Returns:    Boolean : True
    ' *
    ' * Parameters: obj       - An Object, that can be serialized using a XmlSerializer
    ' *             xmlString - An XML-String
    ' *
    ' ******************************************************************************************************
    <ComVisible(False)>
    Public Shared Function SaveObjToXmlStr(ByVal obj As Object, ByRef xmlString As String) As Boolean

        If obj Is Nothing Then Throw New ArgumentNullException("obj")
        Dim xmlSerializer As New XmlSerializer(obj.GetType())

        Using xmlStream As New MemoryStream()
            Try
                xmlSerializer.Serialize(xmlStream, obj)
                Using xmlReader As New StreamReader(xmlStream)
                    xmlReader.BaseStream.Seek(0, SeekOrigin.Begin)
                    ' xmlString is assigned only on success; if serialization throws, the caller's
                    ' value stays unchanged.
                    xmlString = xmlReader.ReadToEnd()
                End Using
            Catch ex As InvalidOperationException
                Throw
            End Try
        End Using
        Return True

    End Function

End Class
