' Holds a path string along with a type label, an id and a date text, and uses the path as the
' object's identity. Equals and GetHashCode both compare by the stored path, so a FileName equals
' another FileName or a plain string holding the same path. ToString and Name show the path
' without its folder and extension, except that Name returns the stored text unchanged for types
' starting with "DB".
Imports System.IO


Public Class FileName

    Private _fileName As String
	Private _type As Object = "File"
	Private _date As Object = ""


	Public Property Type As String
		Get
			Return CType(_type, String)
		End Get
		Set
			_type = Value
		End Set
	End Property

    Public Sub New(fullName As String)
        _fileName = fullName
    End Sub

	Private _qqguid As String

    Public Property qqguid As String
        Get
            Return _qqguid
        End Get
        Set(value As String)
            _qqguid = value
        End Set
    End Property

	Public Overrides Function ToString() As String
		Return Path.GetFileNameWithoutExtension(_fileName)
    End Function

    ''' <summary>
    ''' A Type shorter than two characters makes Substring throw, and the empty catch then falls
    ''' through to returning the full stored string, as does any failure in
    ''' GetFileNameWithoutExtension.
    ''' </summary>
    Public Property Name() As String
        Get
            Try
                If Type.Substring(0, 2) = "DB" Then
                    Return _fileName
                End If
                Return Path.GetFileNameWithoutExtension(_fileName)
            Catch ex As Exception
            End Try

            Return _fileName
        End Get
        Set(value As String)
            _fileName = value
        End Set
    End Property

    Public ReadOnly Property FullName() As String
        Get
            Return _fileName
        End Get
    End Property

    Public Overrides Function Equals(obj As Object) As Boolean

        If TypeOf obj Is FileName Then
            Return _fileName.Equals(CType(obj, FileName)._fileName)
        Else
            If TypeOf obj Is String Then

                Return _fileName.Equals(obj)

            Else
                Return False
            End If
        End If

    End Function
    Public Overrides Function GetHashCode() As Integer
        ' A Nothing path hashes as the empty string, so this call does not throw for it.
        Return If(_fileName, "").GetHashCode()
    End Function
    Property QQDate As String
        Get
            Return CType(_date, String)
        End Get
        Set(value As String)
            _date = value
        End Set
    End Property

    Public Function GetFileName() As String
        Return _fileName
    End Function
End Class
