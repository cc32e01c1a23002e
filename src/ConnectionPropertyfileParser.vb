' Parses a key=value text file into a dictionary and checks that the four Aras connection keys are
' present. Parsing happens when IsPropertyFileValid is read, not in the constructor, so Properties
' and ErrorMessages are meaningful only after that read. Reading it again parses the file again:
' earlier values are kept because duplicate keys are skipped, and error messages are appended a
' second time.
Imports System.IO
Public Class ConnectionPropertyfileParser

    Private _propertyFile As String

    Private Const ARAS_URL As String = "ARAS_URL"
    Private Const ARAS_DATABASE As String = "ARAS_DATABASE"
    Private Const ARAS_USER As String = "ARAS_USER"
    Private Const ARAS_PASSWORD As String = "ARAS_PASSWORD"

    Sub New(propertyFile As String)
        _propertyFile = propertyFile
    End Sub

    ''' <summary>
    ''' Each read reruns LoadPropertyFile and ValidateProperties, so callers should read it once.
    ''' </summary>
    Public ReadOnly Property IsPropertyFileValid As Boolean
        Get
            Me.LoadPropertyFile(_propertyFile)
            Return _isPropertyFileValid
        End Get
    End Property
    Private _isPropertyFileValid As Boolean = False

    Public ReadOnly Property Properties As Dictionary(Of String, String)
        Get
            Return _properties
        End Get
    End Property
    Private _properties As Dictionary(Of String, String)

    Public ReadOnly Property ErrorMessages As List(Of String)
        Get
            If _errorMessages Is Nothing Then
                _errorMessages = New List(Of String)
            End If
            Return _errorMessages
        End Get

    End Property
    Private _errorMessages As List(Of String)

    ''' <summary>
    ''' Text from the first '#' onward is dropped. Keys are not trimmed, so "ARAS_USER = admin"
    ''' stores the key "ARAS_USER " with a trailing space, and that key fails the presence check.
    ''' </summary>
    Private Sub LoadPropertyFile(ByVal filePath As String)


        If IO.File.Exists(filePath) Then
            Dim fileText As StreamReader = New StreamReader(filePath)

            Using (fileText)
                While Not fileText.EndOfStream
                    Dim fileLine As String = fileText.ReadLine()

                    If fileLine.Contains("#") Then
                        fileLine = fileLine.Split("#")(0)
                    End If

                    ' Lines without '=' are ignored. The value is the text between the first and
                    ' second '=', so anything after a second '=' is lost.
                    If fileLine.Contains("=") Then
                        Dim property_key As String = fileLine.Split("=")(0)
                        Dim property_value As String = fileLine.Split("=")(1)

                        ' An empty value is stored as an empty string and still counts as present
                        ' during validation.
                        If Not String.IsNullOrEmpty(property_value) Then

                            property_value = property_value.Trim()
                        End If
                        If Me.Properties Is Nothing Then
                            _properties = New Dictionary(Of String, String)
                        End If
                        ' When a key appears more than once, the first occurrence wins.
                        If Not Me.Properties.ContainsKey(property_key) Then
                            _properties.Add(property_key, property_value)
                        End If


                    End If

                End While

            End Using
        Else
            ' With no file, Properties stays Nothing, so ValidateProperties returns False without
            ' adding the missing-key messages.
            Me.ErrorMessages.Add("File not found: " & filePath)
        End If

        If (ValidateProperties()) Then
            _isPropertyFileValid = True
        Else
            _isPropertyFileValid = False
        End If
    End Sub

    ''' <summary>
    ''' Checks every key rather than stopping at the first gap, so one run lists all missing keys.
    ''' </summary>
    Private Function ValidateProperties() As Boolean
        Dim valid As Boolean = True

        If Me.Properties Is Nothing Then
            Return False
        End If

        If Not Me.Properties.ContainsKey(ARAS_URL) Then
            Me.ErrorMessages.Add("Missing ARAS_URL property")
            valid = False
        End If

        If Not Me.Properties.ContainsKey(ARAS_DATABASE) Then
            Me.ErrorMessages.Add("Missing ARAS_DATABASE property")
            valid = False
        End If

        If Not Me.Properties.ContainsKey(ARAS_USER) Then
            Me.ErrorMessages.Add("Missing ARAS_USER property")
            valid = False
        End If

        If Not Me.Properties.ContainsKey(ARAS_PASSWORD) Then
            Me.ErrorMessages.Add("Missing ARAS_PASSWORD property")
            valid = False
        End If

        Return valid
    End Function

End Class
