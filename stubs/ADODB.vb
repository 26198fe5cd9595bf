' Stands in for the Windows COM library ADODB (Microsoft ActiveX Data Objects), which this
' machine does not have: only the members that QuareTix calls, done with System.Text.Encoding.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text

Namespace ADODB

    Public Enum StreamTypeEnum
        adTypeBinary = 1
        adTypeText = 2
    End Enum

    ''' <summary>
    ''' One named value of a Fields collection.
    ''' </summary>
    Public Class Field
        Public Property Value As Object
    End Class

    ''' <summary>
    ''' Named values; a name that is read or set for the first time is added.
    ''' </summary>
    Public Class Fields
        Private ReadOnly m_Fields As New Dictionary(Of String, Field)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal strName As String) As Field
            Get
                If Not m_Fields.ContainsKey(strName) Then m_Fields(strName) = New Field
                Return m_Fields(strName)
            End Get
        End Property

        ''' <summary>
        ''' The value set for a name, or Nothing when none was set.
        ''' </summary>
        Public Function GetValue(ByVal strName As String) As Object
            If m_Fields.ContainsKey(strName) Then Return m_Fields(strName).Value
            Return Nothing
        End Function

        ''' <summary>
        ''' Values are kept as they are set, so there is nothing left to commit.
        ''' </summary>
        Public Sub Update()
        End Sub
    End Class

    ''' <summary>
    ''' A stream of bytes that text is written to and read from in the encoding Charset names.
    ''' </summary>
    Public Class Stream
        Private m_Data As MemoryStream

        Public Property Type As StreamTypeEnum = StreamTypeEnum.adTypeText
        Public Property Charset As String = "unicode"

        Public Property Position As Integer
            Get
                Return CInt(m_Data.Position)
            End Get
            Set(value As Integer)
                m_Data.Position = value
            End Set
        End Property

        Public Sub Open()
            m_Data = New MemoryStream
        End Sub

        Public Sub WriteText(ByVal strText As String)
            Write(Encoding.GetEncoding(Charset).GetBytes(strText))
        End Sub

        Public Sub Write(ByVal bytBuffer As Byte())
            m_Data.Write(bytBuffer, 0, bytBuffer.Length)
        End Sub

        Public Sub Flush()
            m_Data.Flush()
        End Sub

        ''' <summary>
        ''' The bytes from Position to the end.
        ''' </summary>
        Public Function Read() As Byte()
            Dim bytBuffer(CInt(m_Data.Length - m_Data.Position) - 1) As Byte
            m_Data.Read(bytBuffer, 0, bytBuffer.Length)
            Return bytBuffer
        End Function

        ''' <summary>
        ''' The text from Position to the end, decoded with Charset.
        ''' </summary>
        Public Function ReadText() As String
            Return Encoding.GetEncoding(Charset).GetString(Read())
        End Function

        Public Sub Close()
            m_Data.Dispose()
            m_Data = Nothing
        End Sub
    End Class

End Namespace
