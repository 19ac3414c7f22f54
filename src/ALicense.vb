''' <summary>
''' Builds, parses, checks and stores a signed license code shaped as "=" + message + "-" +
''' signature + "=", where the message is a month/two-digit-year expiry or a major.minor version,
''' then a dash and the owner name. GenerateCode composes and signs the message and assigns it to
''' Code. The Code setter splits any code back into LimitType, Limit1, Limit2 and OwnerName. Verify
''' checks the signature with the public key, and OK combines that check with a limit comparison.
''' Save and Load move the code to and from a text file.
''' </summary>
Public Class ALicense
    'lcode looks like "Jun/16-name--------------------------------------------------------"
    Private LicenseCode As String

    Public OwnerName As String
    ''' <summary>
    ''' Month (1–12) for MonthYear codes, major version for MajorMinor codes.
    ''' </summary>
    Private Limit1 As Integer
    ''' <summary>
    ''' Year minus 2000 for MonthYear codes (16 for 2016), minor version for MajorMinor codes.
    ''' </summary>
    Private Limit2 As Integer
    Public LimitType As LimitTypes
    Private Const publickey As String = "<DSAKeyValue><P>9hCgcm4Oyp8msv0GLAOm1muKlvf6rWj6S2N8zZhkrtPEkW8AnBUyXzuNRxlqd3D0tnjl0et1VJonV8tvoB07+w==</P><Q>8f4h+JbJbCncdTqylV9ijbTV8Tk=</Q><G>ydJ1xP7XldjbMAL/y1EA4HH/QBY5iDd3+Dhz+JuHOkId8bluab6GWFMjkNF6Tm6Y59aOV74CfHi0ru3V7WkU0A==</G><Y>FV4KyXLZ+M0Lkl2GNdpEZd7dnu596pETeQcAz9NkrRQSed5XkrOK5d2AfM0svzj0PThC6TM5siLitzcCYJd75g==</Y><J>AAAAAQRO1jx54b8gy7EjItEUd8QpA/V7CJOtI9JhG2WqkXq5mY1RRzopgIZrdQ3K</J><Seed>Z2/DdFDBWwcARwIiiNWSh43sLlk=</Seed><PgenCounter>CA==</PgenCounter></DSAKeyValue>"
    Private Const privatekey As String = ""

    ''' <summary>
    ''' Creates a new 512-bit DSA pair and shows the public-only and the full XML in input boxes for
    ''' copying; nothing is kept on the instance.
    ''' </summary>
    Public Sub NewKeys()
        Dim dsa As New System.Security.Cryptography.DSACryptoServiceProvider(512)
        InputBox("public key", , dsa.ToXmlString(False))
        InputBox("private key", , dsa.ToXmlString(True))
    End Sub

    ''' <summary>
    ''' Only a non-empty code is parsed; otherwise LimitType stays 0, which matches neither enum
    ''' member, so the version and date getters throw until a limit or code is set.
    ''' </summary>
    Public Sub New(Optional ByVal NewCode As String = "")
        If NewCode = "" = False Then
            Code = NewCode
        End If
    End Sub

    Public Enum LimitTypes
        MonthYear = 1
        MajorMinor = 2
    End Enum



    ''' <summary>
    ''' Example: ExpiryDate in June 2016 with owner Ann gives "Jun/16-Ann", and version 2.3 gives
    ''' "2.3-Ann". The message's UTF-16 bytes are hashed with SHA-1 and DSA-signed. The 40-byte
    ''' signature is 56 Base64 characters ending in "==", and only the first 54 are kept; Verify
    ''' appends the "==" again.
    ''' </summary>
    Public Sub GenerateCode()
        Dim message As String
        Select Case Me.LimitType
            Case LimitTypes.MajorMinor
                message = MajorVersion & "." & MinorVersion
            Case LimitTypes.MonthYear
                Select Case Me.ExpiryDate.Month
                    Case Is = 1
                        message = "Jan"
                    Case Is = 2
                        message = "Feb"
                    Case Is = 3
                        message = "Mar"
                    Case Is = 4
                        message = "Apr"
                    Case Is = 5
                        message = "May"
                    Case Is = 6
                        message = "Jun"
                    Case Is = 7
                        message = "Jul"
                    Case Is = 8
                        message = "Aug"
                    Case Is = 9
                        message = "Sep"
                    Case Is = 10
                        message = "Oct"
                    Case Is = 11
                        message = "Nov"
                    Case Is = 12
                        message = "Dec"
                End Select
                message &= "/"
                ' The Code setter expects exactly two year digits here.
                message &= ExpiryDate.Year - 2000
        End Select
        message &= "-" & OwnerName

        Dim csp As New System.Security.Cryptography.DSACryptoServiceProvider
        csp.FromXmlString(privatekey)

        Dim sha1 As New System.Security.Cryptography.SHA1Managed
        Dim SecuredKey As Byte() = sha1.ComputeHash(System.Text.Encoding.Unicode.GetBytes(message))

        Dim Signedkey As Byte() = csp.SignHash(SecuredKey, "SHA1")

        Dim sKey As String = Convert.ToBase64String(Signedkey)

        sKey = sKey.Substring(0, 54)

        ' Assigning through Code re-parses the result. The last 56 characters are always the dash,
        ' the 54 signature characters and the closing "=", which the setter and Verify cut by
        ' position.
        Me.Code = "=" & message & "-" & sKey & "="
    End Sub

    Public Property Code() As String

        Get
            Return LicenseCode
        End Get

        Set(ByVal value As String)
            Try
                ' Trims, adds missing "=" marks and removes line breaks, so a code pasted over
                ' several lines still parses.
                value = value.Trim
                If value.EndsWith("=") = False Then
                    value &= "="
                End If
                If value.StartsWith("=") = False Then
                    value = "=" & value
                End If
                value = value.Replace(vbCrLf, "")
                LicenseCode = value

                ' Position 0 is "=", so a "/" at 4 marks a month code: "=Jun/16-Ann..." gives
                ' Limit1 6 and Limit2 16, with the owner from position 8 up to the 56-character
                ' tail.
                If Me.LicenseCode.Substring(4, 1) = "/" Then
                    LimitType = LimitTypes.MonthYear
                    Select Case Me.LicenseCode.Substring(1, 3)
                        Case Is = "Jan"
                            Limit1 = 1
                        Case Is = "Feb"
                            Limit1 = 2
                        Case Is = "Mar"
                            Limit1 = 3
                        Case Is = "Apr"
                            Limit1 = 4
                        Case Is = "May"
                            Limit1 = 5
                        Case Is = "Jun"
                            Limit1 = 6
                        Case Is = "Jul"
                            Limit1 = 7
                        Case Is = "Aug"
                            Limit1 = 8
                        Case Is = "Sep"
                            Limit1 = 9
                        Case Is = "Oct"
                            Limit1 = 10
                        Case Is = "Nov"
                            Limit1 = 11
                        Case Is = "Dec"
                            Limit1 = 12
                    End Select
                    Limit2 = valint(Me.LicenseCode.Substring(5, 2))

                    OwnerName = Me.LicenseCode.Substring(8, LicenseCode.Length - 56 - 8)

                ElseIf Me.LicenseCode.Substring(2, 1) = "." Then
                    ' A "." at position 2 means a one-digit major: "=2.3-Ann..." gives 2 and 3,
                    ' with the owner from position 5.
                    LimitType = LimitTypes.MajorMinor

                    Limit1 = valint(Me.LicenseCode.Substring(1, 1))
                    Limit2 = valint(Me.LicenseCode.Substring(3, 1))
                    OwnerName = Me.LicenseCode.Substring(5, LicenseCode.Length - 56 - 5)
                ElseIf Me.LicenseCode.Substring(3, 1) = "." Then
                    ' A "." at position 3 means a two-digit major: "=12.3-Ann..." gives 12 and 3,
                    ' with the owner from position 6. If no shape matches, the code is stored but
                    ' the parsed fields keep their earlier values.
                    LimitType = LimitTypes.MajorMinor

                    Limit1 = valint(Me.LicenseCode.Substring(1, 2))
                    Limit2 = valint(Me.LicenseCode.Substring(4, 1))
                    OwnerName = Me.LicenseCode.Substring(6, LicenseCode.Length - 56 - 6)
                End If
            Catch
                ' Any exception, such as Substring on a code shorter than the fixed offsets, ends
                ' here with version 0.0, the demo owner name and no code.
                LicenseCode = ""
                LimitType = LimitTypes.MajorMinor
                Limit1 = 0
                Limit2 = 0
                OwnerName = "(demo version)"
            End Try

        End Set

    End Property

    ''' <summary>
    ''' The getter returns the 28th of the stored month in year 2000 + Limit2, so 6 and 16 give 28
    ''' June 2016. The setter switches to MonthYear and keeps only the month and year.
    ''' </summary>
    Public Property ExpiryDate() As System.DateTime
        Get
            If LimitType = LimitTypes.MonthYear Then
                Dim exp As New System.DateTime(2000 + Limit2, Limit1, 28)
                Return exp
            Else
                Throw New Exception("E269872")
            End If
        End Get
        Set(ByVal value As System.DateTime)
            LimitType = LimitTypes.MonthYear
            Limit1 = value.Month
            Limit2 = value.Year - 2000
        End Set
    End Property

    ''' <summary>
    ''' The setter switches the type but leaves Limit2 unchanged, so after a date limit MinorVersion
    ''' must be set as well.
    ''' </summary>
    Public Property MajorVersion() As Integer
        Get
            If LimitType = LimitTypes.MajorMinor Then
                Return Limit1
            Else
                Throw New Exception("E269855")
            End If
        End Get
        Set(ByVal Value As Integer)
            LimitType = LimitTypes.MajorMinor
            limit1 = Value
        End Set
    End Property

    Public Property MinorVersion() As Integer
        Get
            If LimitType = LimitTypes.MajorMinor Then
                Return Limit2
            Else
                Throw New Exception("E265472")
            End If
        End Get
        Set(ByVal Value As Integer)
            LimitType = LimitTypes.MajorMinor
            Limit2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns 1 for a matching signature and 0 for a mismatch or any failure, such as a too-short
    ''' code. It returns 2 only when creating the SHA-1 hasher throws InvalidOperationException. It
    ''' works on the stored code alone, not on the parsed fields, and hashes the message the same
    ''' way GenerateCode does.
    ''' </summary>
    Public Function Verify() As Integer

        Try
            Dim message As String = LicenseCode.Substring(1, LicenseCode.Length - 56 - 1)

            ' The signature starts 55 characters from the end, just after the dash. Adding "=="
            ' restores the Base64 padding that GenerateCode dropped.
            Dim SignedKey As String = LicenseCode.Substring(LicenseCode.Length - 55, 54) & "=="
            Dim csp As New System.Security.Cryptography.DSACryptoServiceProvider

            csp.FromXmlString(publickey)

            Dim sha1 As System.Security.Cryptography.SHA1Managed
            Try
                sha1 = New System.Security.Cryptography.SHA1Managed
            Catch ex As InvalidOperationException
                Return 2
            End Try

            If sha1 Is Nothing Then
                Return 0
            Else
                Dim SecuredKey As Byte() = sha1.ComputeHash(System.Text.Encoding.Unicode.GetBytes(message))
                Dim result As Boolean = csp.VerifyHash(SecuredKey, "SHA1", Convert.FromBase64String(SignedKey))
                If result = True Then
                    Return 1
                Else
                    Return 0
                End If
            End If

        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' True only for a verified code whose limit is not below the release. For version 2.3, release
    ''' 2.1 passes and 2.4 fails. For expiry June 2016, 2016/6 passes and 2016/7 fails. The version
    ''' arguments matter only for MajorMinor codes, and the year and month only for MonthYear codes.
    ''' </summary>
    Public Function OK(ByVal VerMajor As Integer, ByVal VerMinor As Integer, ByVal RelYear As Integer, ByVal RelMonth As Integer) As Boolean
        If Me.Verify = 1 Then
            Select Case Me.LimitType
                Case LimitTypes.MajorMinor
                    If Me.MajorVersion > VerMajor Then
                        Return True
                    ElseIf Me.MajorVersion = VerMajor Then
                        If Me.MinorVersion >= VerMinor Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Case LimitTypes.MonthYear
                    If Me.ExpiryDate.Year > RelYear Then
                        Return True
                    ElseIf Me.ExpiryDate.Year = RelYear Then
                        If Me.ExpiryDate.Month >= RelMonth Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
            End Select
        Else

            Return False

        End If
    End Function

    ''' <summary>
    ''' Writes the code to licensecode.txt in a fixed subfolder of the roaming application-data
    ''' folder, creating the folder if needed and replacing any earlier file.
    ''' </summary>
    Public Sub Save()
        ' Store the license code
        Dim dfs As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\BRIVIMEX\LISA"
        If My.Computer.FileSystem.DirectoryExists(dfs) = False Then
            My.Computer.FileSystem.CreateDirectory(dfs)
        End If
        Dim fnum As Integer = FreeFile()
        FileOpen(fnum, dfs & "\licensecode.txt", OpenMode.Output) : Print(fnum, Me.Code) : FileClose(fnum)

    End Sub

    ''' <summary>
    ''' Reads the first line written by Save through Code so it is parsed. If the file cannot be
    ''' opened or read, the handle is closed and the code is reset through the setter.
    ''' </summary>
    Public Sub Load()

        ' Retrieve the license code from disk
        Dim dfs As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\BRIVIMEX\LISA"
        Dim fnum As Integer = FreeFile()
        Try
            FileOpen(fnum, dfs & "\licensecode.txt", OpenMode.Input)
            Code = LineInput(fnum)
            FileClose(fnum)
        Catch ex As Exception
            FileClose(fnum)
            Code = ""
        End Try

    End Sub
End Class
