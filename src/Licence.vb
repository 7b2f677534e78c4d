' Holds a name, an extra string and a code read from a licence file, and checks the code against
' one computed from the name and extra. ReadFromFile takes the three values from the file's first
' three lines. CheckLicence then compares m_Code with GetLicenceFromName(m_Name, m_Extra). CheckCD
' separately looks for a ready CD drive whose volume label matches a title. Read and drive-query
' exceptions are caught and give False.
Imports System.IO

Public Class Licence

    Public CDLABEL As String = "LMBMM"
    Public ISDEMO As Boolean = True
    Public ISTIMELIMITED As Boolean = False

    Private m_Name As String = ""
    Private m_Extra As String = ""
    Private m_Code As String = ""

    Sub New()

    End Sub

    Public Function ReadFromFile(ByVal aFilePath As String) As Boolean

        If Not File.Exists(aFilePath) Then
            Return False
        End If

        Try

            ' The file is read as UTF-8. Any exception returns False, but fields already read keep
            ' their new values.
            Dim aStreamReader As New IO.StreamReader(aFilePath, System.Text.Encoding.UTF8)

            m_Name = aStreamReader.ReadLine()
            m_Extra = aStreamReader.ReadLine()
            m_Code = aStreamReader.ReadLine()

            aStreamReader.Close()
            aStreamReader.Dispose()
            aStreamReader = Nothing

        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function


    Public Function CheckLicence() As Boolean

        Dim retBoo As Boolean = False

        ' An empty name or code fails before any code is computed.
        If m_Name.Length = 0 Or _
            m_Code.Length = 0 Then Return False

        If m_Code = GetLicenceFromName(m_Name, m_Extra) Then
            retBoo = True
        End If

        Return retBoo

    End Function

    Public Function GetName() As String
        Return m_Name
    End Function

    Public Function GetExtra() As String
        Return m_Extra
    End Function

    Public Function GetLicenceFromName(ByVal aName As String, ByVal anExtra As String) As String

        Dim aMidd As String = ""
        Dim aLicence As String
        Dim aNumb As Long = 0
        Dim anInt As Long

        Dim aPath As String = AppDomain.CurrentDomain.BaseDirectory

        aLicence = ""

        ' Names of four characters or fewer give an empty string.
        If aName.Length > 4 Then

            For i As Long = 0 To aName.Length - 1
                ' For each character, its code is added, the total is multiplied by 6, and twice
                ' its 0-based position is added, so character order matters; after a first "A"
                ' (65) the value is 390.
                aNumb = aNumb + AscW(aName.Substring(i, 1))
                aNumb = aNumb * 6
                aNumb = aNumb + 2 * i
            Next
            aNumb = aNumb + 7539

            If anExtra.Length > 0 Then
                ' `/` divides as floating point, so the product with half the extra's length is
                ' rounded back into a Long.
                aNumb = aNumb * anExtra.Length / 2
            End If

            aMidd = aNumb.ToString

            ' Both halvings convert a Double with banker's rounding. A 5-character name takes its
            ' character at index 2 (2.5 becomes 2), and a 7-digit number gets it inserted at
            ' position 4 (3.5 becomes 4).
            anInt = aMidd.Length / 2
            aMidd = aMidd.Insert(anInt, aName.Substring(aName.Length / 2, 1))

            aLicence = aMidd
        End If

        Return aLicence


    End Function

    Public Sub SetName(ByVal aName As String)
        m_Name = aName
    End Sub

    Public Function CheckCD(ByVal aTitleName As String) As Boolean
        Dim aDriveInfoColl() As DriveInfo
        Dim aDriveInfo As DriveInfo

        Try
            aDriveInfoColl = DriveInfo.GetDrives()

            For Each aDriveInfo In aDriveInfoColl
                ' Only ready CD-ROM drives are compared, because reading VolumeLabel on a drive
                ' that is not ready raises an IOException; any exception still ends in False.
                If aDriveInfo.DriveType = DriveType.CDRom Then
                    If aDriveInfo.IsReady Then
                        If aDriveInfo.VolumeLabel = aTitleName Then Return True
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

        Return False

    End Function

End Class
