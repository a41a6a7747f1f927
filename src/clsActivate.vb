Imports Microsoft.Win32
Imports System.Security

Public Class clsActivate

    ' Public property vars
    Private RegPathExpiration As String ' Registrypfad für Ablaufdatum der Lizenz bzw. Trial
    Private RegPathLastUse As String    ' Registrypfad für letzten Startzeitpunkt

#Region "Structures, Enumerators, Types"
    ' Lizenzinformationen
    Public Structure ActivationData
        Dim AppName As String           ' Programmname
        Dim UserName As String          ' Username der über die Supportseite registriert wurde
        Dim Company As String           ' Firmenname des Usernamens
        Dim Street As String            ' Straße des Users
        Dim PLZ As String               ' Postleitzahl des Users
        Dim City As String              ' Stadt des Users
        Dim Email As String             ' E-Mailadresse des Users
        Dim ProductID As String         ' ProduktSchlüssel
        Dim ActivationKey As String     ' Aktivierungsschlüssel (ID)
    End Structure

    ' Liste der Registry Haupt-Key, Enumeration wird bei ctrlActivate verwendet
    Public Enum eRegHKeys
        HKCR        ' Hive: HKEY_CLASSES_ROOT
        HKCU        ' Hive: HKEY_CURRENT_USER
        HKLM        ' Hive: HKEY_LOCAL_MACHINE
        HKU         ' Hive: HKEY_USERS
        HKCC        ' Hive: HKEY_CURRENT_CONFIG
    End Enum
#End Region

#Region "private"


    ' Liefert den Namen des Betriebssystems
    Private Function GetOS() As String
        Return My.Computer.Info.OSFullName
    End Function

    ' Liefert Teile der SID
    Private Function GetSID() As String

        Dim Account As New Security.Principal.NTAccount(StringDecoder.DecodeString(""))
        Dim sid As Security.Principal.SecurityIdentifier
        Dim sidArray() As String

        sid = DirectCast(Account.Translate(GetType(Security.Principal.SecurityIdentifier)), Security.Principal.SecurityIdentifier)
        sidArray = Split(sid.ToString, StringDecoder.DecodeString(","))

        Return sidArray(4) + StringDecoder.DecodeString(",") + sidArray(5) + StringDecoder.DecodeString(",") + sidArray(6)
    End Function

    ' Daten in die Registry schreiben
    Private Function WriteDataToKey(ByVal pHkey As eRegHKeys, ByVal RegSubKey As String, ByVal RegValueName As String, ByVal RegValue As Object) As Boolean

        Dim RootKey As RegistryKey
        Dim RegKey As RegistryKey

        Try
            ' Ermittle Hauptschlüssel
            Select Case pHkey
                Case eRegHKeys.HKCR
                    RootKey = Registry.ClassesRoot
                Case eRegHKeys.HKCC
                    RootKey = Registry.CurrentConfig
                Case eRegHKeys.HKCU
                    RootKey = Registry.CurrentUser
                Case eRegHKeys.HKLM
                    RootKey = Registry.LocalMachine
                Case eRegHKeys.HKU
                    RootKey = Registry.Users
            End Select

            RegKey = RootKey.OpenSubKey(RegSubKey, True)
            If RegKey Is Nothing Then
                RegKey = RootKey.CreateSubKey(RegSubKey)
            End If

            ' Write Data in the registry
            RegKey.SetValue(RegValueName, RegValue)
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ' Lösche Key in Registry
    Private Function DeleteKey(ByVal pHkey As eRegHKeys, ByVal RegSubKey As String) As Boolean

        Dim RootKey As RegistryKey
        Dim RegKey As RegistryKey

        Try
            ' Ermittle Hauptschlüssel
            Select Case pHkey
                Case eRegHKeys.HKCR
                    RootKey = Registry.ClassesRoot
                Case eRegHKeys.HKCC
                    RootKey = Registry.CurrentConfig
                Case eRegHKeys.HKCU
                    RootKey = Registry.CurrentUser
                Case eRegHKeys.HKLM
                    RootKey = Registry.LocalMachine
                Case eRegHKeys.HKU
                    RootKey = Registry.Users
            End Select

            RegKey = RootKey.OpenSubKey(RegSubKey, True)
            If Not RegKey Is Nothing Then
                ' Delete Key from registry
                RootKey.DeleteSubKey(RegSubKey)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ' Lies Daten aus der Registry
    Private Function ReadDataFromKey(ByVal pHkey As eRegHKeys, ByVal RegSubKey As String, ByVal RegValueKey As String, Optional ByRef ErrorHandler As String = "") As String

        Dim RootKey As RegistryKey
        Dim RegKey As RegistryKey
        Dim x As String

        ' Ermittle Hauptschlüssel (HKCR, HKCU, HKLM, HKU, HKCC)
        Select Case pHkey
            Case eRegHKeys.HKCR
                RootKey = Registry.ClassesRoot
            Case eRegHKeys.HKCC
                RootKey = Registry.CurrentConfig
            Case eRegHKeys.HKCU
                RootKey = Registry.CurrentUser
            Case eRegHKeys.HKLM
                RootKey = Registry.LocalMachine
            Case eRegHKeys.HKU
                RootKey = Registry.Users
        End Select

        Try
            RegKey = RootKey.OpenSubKey(RegSubKey)
            If Not RegKey Is Nothing Then
                ' Read Data from the registry
                x = RegKey.GetValue(RegValueKey)
            End If

        Catch ex As Exception
            ErrorHandler = ex.Message
        Finally
            If ErrorHandler = StringDecoder.DecodeString("") And x = StringDecoder.DecodeString("") Then
                ErrorHandler = StringDecoder.DecodeString("")
            End If
        End Try

        Return x

    End Function

    ' Encodiert reale Zahlenwerte in chifrierten String
    Private Function CodeStringFromTime(ByVal dt As String) As String

        Dim remaining As String = StringDecoder.DecodeString("")
        Dim entcodierung As String = StringDecoder.DecodeString("")
        Dim cText As String = StringDecoder.DecodeString("")
        Randomize()
        dt = ReverseString(dt)
        remaining = dt
        Dim c As Integer
        c = (Int(Rnd() * 88) + 37)
        If c < 0 Then
            cText = c
            cText = Right(cText, Len(cText) - 1)
            c = CInt(cText)
        End If
        c = c / 2
        entcodierung = CStr(c) + StringDecoder.DecodeString(":")
        Dim i As Integer
        For i = 1 To Len(remaining)
            entcodierung = entcodierung + CStr(Asc(Left(remaining, i)) - c) + StringDecoder.DecodeString(":")
            c = c + 1
            remaining = Right(remaining, Len(remaining) - 1)
        Next i
        Return entcodierung
    End Function

    ' Decodiert chifrierten String zurück in reale Zahlen
    Private Function CodeTimeFromString(ByVal entcodierung As String) As String

        Dim i As Integer
        Dim digits As String = StringDecoder.DecodeString("")
        Dim decoded As String = StringDecoder.DecodeString("")
        If entcodierung = StringDecoder.DecodeString("") Then Return StringDecoder.DecodeString("")

        Do While Left(entcodierung, 1) <> StringDecoder.DecodeString(":")
            digits = digits + Left(entcodierung, 1)
            entcodierung = Right(entcodierung, Len(entcodierung) - 1)
        Loop
        i = CInt(digits)

        digits = StringDecoder.DecodeString("")
        entcodierung = Right(entcodierung, Len(entcodierung) - 1)
        Do While entcodierung <> StringDecoder.DecodeString("")
            Do While Not Left(entcodierung, 1) = StringDecoder.DecodeString(":")
                digits = digits + Left(entcodierung, 1)
                entcodierung = Right(entcodierung, Len(entcodierung) - 1)
            Loop
            decoded = decoded + Chr(CInt(CLng(digits) + i))
            entcodierung = Right(entcodierung, Len(entcodierung) - 1)
            digits = StringDecoder.DecodeString("")
            i = i + 1
        Loop
        Return ReverseString(decoded)

    End Function

    ' Kehrt die Reihenfolge der Zeichen einer Zeichenkette um
    Private Function ReverseString(ByVal Text As String) As String

        Dim Reversed = StringDecoder.DecodeString("")
        Dim i As Integer
        For i = 1 To Len(Text)
            Reversed = Reversed + Left(Right(Text, i), 1)
        Next i
        Return Reversed
    End Function

#End Region


#Region "public properties class vars"

    ' Schnittstelle zur LizenzDatei
    Private mLicenseData As ActivationData
    Private mActivationKey As String
    Private mProductKey As String

    ' Public property vars
    Private mMasterKey As String        ' Master Key wird von der  ctrlActivate Bedienklasse beschrieben
    Private mTrialTime As Double        ' Time in days for trial. Default is 30 days

    ' Registry 
    Private mRegHkey As eRegHKeys
    Private mRegSubkey As String
    Private mRegExpiration As String
    Private mRegLastUse As String

    ' Paths
    Private mLicFilename As String
    Private mPgmShortcut As String
    Private mAppPath As String


    ''' <summary>
    ''' Liefert und Kapselt einen ActivationData Type, siehe diesbezüglich clsActivate
    ''' </summary>
    ''' <value>ActivationData</value>
    ''' <returns>ActivationData</returns>
    ''' <remarks></remarks>
    Public Property LicenseData() As clsActivate.ActivationData
        Get
            Return mLicenseData
        End Get
        Set(ByVal value As clsActivate.ActivationData)
            mLicenseData = value
        End Set
    End Property

    ''' <summary>
    ''' Liefert Master Key für Produktregistrierung
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks>Beschreibung: Master Key in der property MasterKey abspeichern.
    ''' Master Key als eindeutige Produktkennzeichnung erstellen.</remarks>
    Public Property MasterKey() As String
        Get
            Return mMasterKey
        End Get
        Set(ByVal value As String)
            mMasterKey = value
        End Set
    End Property

    ''' <summary>
    ''' Liefert die Trialzeit in Tagen
    ''' </summary>
    ''' <value>Double</value>
    ''' <returns>Double</returns>
    ''' <remarks></remarks>
    Public Property TrialTime() As Double
        Get
            Return mTrialTime
        End Get
        Set(ByVal value As Double)
            mTrialTime = value
        End Set
    End Property

    Public Property RegHKEY() As eRegHKeys
        Get
            Return mRegHkey
        End Get
        Set(ByVal value As clsActivate.eRegHKeys)
            mRegHkey = value
        End Set
    End Property

    Public Property RegSubkey() As String
        Get
            Return mRegSubkey
        End Get
        Set(ByVal value As String)
            mRegSubkey = value
        End Set
    End Property

    Public Property LicFileName As String
        Get
            Return mLicFilename
        End Get
        Set(value As String)
            mLicFilename = value
        End Set
    End Property

    Public Property PgmShortcut() As String
        Get
            Return mPgmShortcut
        End Get
        Set(ByVal value As String)
            mPgmShortcut = value
            mRegExpiration = StringDecoder.DecodeString("GŗɎ͞") + mPgmShortcut + StringDecoder.DecodeString("\ĲȰ")
            mRegLastUse = StringDecoder.DecodeString("GŗɎ͞") + mPgmShortcut + StringDecoder.DecodeString("\Ĳȳ")
        End Set
    End Property

    Public Property AppPath() As String
        Get
            Return mAppPath
        End Get
        Set(ByVal value As String)
            mAppPath = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks>Default Werte wie LicFileName und TrialTime (30) definieren</remarks>
    Public Sub New()
        ' Defaults can be changed later, after new clsActivate.
        mRegHkey = eRegHKeys.HKLM
        mLicFilename = StringDecoder.DecodeString("")
        mTrialTime = 30
        Dim demoF As New frmDemo()
        demoF.ShowDialog()
    End Sub

    ''' <summary>
    ''' Create Product ID with SecureHash
    ''' </summary>
    ''' <param name="AppName"></param>
    ''' <param name="UserName"></param>
    ''' <param name="Company"></param>
    ''' <param name="Street"></param>
    ''' <param name="PLZ"></param>
    ''' <param name="City"></param>
    ''' <param name="email"></param>
    ''' <returns></returns>
    ''' <remarks>Eine Product ID ist verschlüsselt und enthält Anwenderdaten.</remarks>
    Public Function MakeProductID(ByVal AppName As String, ByVal UserName As String, ByVal Company As String, ByVal Street As String, ByVal PLZ As String, ByVal City As String, ByVal email As String) As String
        Dim i As Integer
        Dim geheimstring As String = StringDecoder.DecodeString("")
        Dim userData As String = StringDecoder.DecodeString("")
        Dim puf As String = StringDecoder.DecodeString("")
        Dim pw As String = StringDecoder.DecodeString("")

        ' Secure Key 1 per RunTime
        geheimstring = GetOS() + GetSID() + AppName + mMasterKey
        userData = UserName + Company + Street + PLZ + City + email
        puf = SecureHasher.SecureHash(geheimstring + userData)
        For i = 1 To Len(puf)
            If i Mod 5 = 0 Then
                pw = pw + Mid(puf, i, 1) + StringDecoder.DecodeString(",")
            Else
                pw = pw + Mid(puf, i, 1)
            End If
        Next i
        If Right(pw, 1) = StringDecoder.DecodeString(",") Then
            pw = Mid(pw, 1, Len(pw) - 1)
        End If
        Return pw

    End Function

    ''' <summary>
    ''' Liefert den Aktivation Key auf Basis der ProduktID
    ''' </summary>
    ''' <param name="ProductID"></param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function MakeActivationKey(ByVal ProductID As String) As String

        Dim i, puf As Integer
        Dim pw As String = StringDecoder.DecodeString("")
        Dim key As String = StringDecoder.DecodeString("")

        ' Secure Key 2 per ProduktHash
        For i = 1 To Len(ProductID)
            puf = Asc(Mid(ProductID, i, 1)) + 13        ' Aus Productkey baue neuen Passwortstring mit "Checksumme"
            pw = ProductID + pw + Chr(puf)              ' ProductID + pw + einzelnen Chr() reinpacken
        Next i
        pw = SecureHasher.SecureHash(pw)
        For i = 1 To Len(pw)
            If i Mod 5 = 0 Then
                key = key + Mid(pw, i, 1) + StringDecoder.DecodeString(",")
            Else
                key = key + Mid(pw, i, 1)
            End If
        Next i
        If Right(key, 1) = StringDecoder.DecodeString(",") Then
            key = Mid(key, 1, Len(key) - 1)
        End If
        Return key

    End Function

    ''' <summary>
    ''' Liefert das Ablaufdatum der Lizenz (decodiert)
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function GetExpirationDate() As String
        Return CodeTimeFromString(ReadDataFromKey(mRegHkey, mRegSubkey, mRegExpiration))
    End Function

    ''' <summary>
    ''' Liefert das letzte Benutzungsdatum
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks>Beschreibung: Lesen
    ''' Gibt das letzte Benutzungsdatum aus der Registry zurück</remarks>
    Public Function GetLastUseDate() As String
        Return CodeTimeFromString(ReadDataFromKey(mRegHkey, mRegSubkey, mRegLastUse))
    End Function

    ''' <summary>
    ''' Rechnet die verbleibende Zeit für den Trialzeitraum in Tagen aus
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function GetRemainTime() As String
        Dim exp As Date
        exp = CodeTimeFromString(ReadDataFromKey(mRegHkey, mRegSubkey, mRegExpiration))
        Return DateDiff(DateInterval.Day, Now, exp).ToString
    End Function

    ''' <summary>
    ''' Prüft, ob die Trialzeit noch läuft. Wird repetitiv in  ctrlActivate abgefragt/benutzt.
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks>Wenn die Zeit bereits abgelaufen ist,
    '''   dann schalte das Programm für Trial/demo OFFLINE</remarks>
    Public Function IsTrial() As Boolean
        Dim exp, lu As String
        exp = CodeTimeFromString(ReadDataFromKey(mRegHkey, mRegSubkey, mRegExpiration))
        If Not IsDate(exp) Then Return False
        lu = CodeTimeFromString(ReadDataFromKey(mRegHkey, mRegSubkey, mRegLastUse))
        If Not IsDate(lu) Then Return False
        If exp > Now Then
            If lu > Now Then
                ' Schummeln an der Systemzeit erkannt
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Setzt das Trial Ablaufdatum
    ''' </summary>
    ''' <remarks>Beschreibung: Setzen
    ''' Setzt das Trial Ablaufdatum auf NOW+Anzahl der Trialtage</remarks>
    Public Sub SetExpiration()
        WriteDataToKey(mRegHkey, mRegSubkey, mRegExpiration, CodeStringFromTime(CStr(DateAdd(DateInterval.Day, mTrialTime, Now))))
    End Sub

    ''' <summary>
    ''' Setzt das letzte Benutzungsdatum
    ''' </summary>
    ''' <remarks>Beschreibung: Setzen
    ''' Setzt das letzte Benutzungsdatum auf NOW</remarks>
    Public Sub SetLastUse()
        WriteDataToKey(mRegHkey, mRegSubkey, mRegLastUse, CodeStringFromTime(Now.ToString))
    End Sub

    ''' <summary>
    ''' Schreibt LizenDatei.
    ''' </summary>
    ''' <param name="AppName"></param>
    ''' <param name="UserName"></param>
    ''' <param name="Company"></param>
    ''' <param name="Street"></param>
    ''' <param name="PLZ"></param>
    ''' <param name="City"></param>
    ''' <param name="Email"></param>
    ''' <param name="LicName"></param>
    ''' <param name="LicType"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks>Lizenzdatei schreiben</remarks>
    Public Function WriteLicenseFile(ByVal AppName As String, ByVal UserName As String, ByVal Company As String, ByVal Street As String, ByVal PLZ As String, ByVal City As String, ByVal Email As String, ByVal LicName As String, ByVal LicType As String) As Boolean

        Dim xmlFilename As String = mAppPath + StringDecoder.DecodeString("]") + mLicFilename
        If My.Computer.FileSystem.FileExists(xmlFilename) Then
            My.Computer.FileSystem.DeleteFile(xmlFilename, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
        End If

        Dim settings As New System.Xml.XmlWriterSettings
        settings.Indent = True
        Dim writer As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(xmlFilename, settings)

        With writer
            .WriteStartDocument()
            .WriteStartElement(StringDecoder.DecodeString(""))
            .WriteElementString(StringDecoder.DecodeString(""), AppName)
            .WriteElementString(StringDecoder.DecodeString(""), UserName)
            .WriteElementString(StringDecoder.DecodeString(""), Company)
            .WriteElementString(StringDecoder.DecodeString(""), Street)
            .WriteElementString(StringDecoder.DecodeString("SŎɛ"), PLZ)
            .WriteElementString(StringDecoder.DecodeString(""), City)
            .WriteElementString(StringDecoder.DecodeString("@ŉɢͫѭ"), Email)
            .WriteElementString(StringDecoder.DecodeString(""), LicName)
            .WriteElementString(StringDecoder.DecodeString(""), LicType)
            .WriteEndElement()
            .WriteEndDocument()
            .Close()
        End With

        Return True

    End Function

    ''' <summary>
    ''' Liest aus der Lizenzdatei
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function ReadLicenseFile() As Boolean

        Dim xmlFilename As String = mAppPath + StringDecoder.DecodeString("]") + mLicFilename
        Dim exist As Boolean
        Dim reader As System.Xml.XmlReader
        Dim settings As System.Xml.XmlReaderSettings

        If My.Computer.FileSystem.FileExists(xmlFilename) Then
            reader = System.Xml.XmlReader.Create(xmlFilename, settings)
            With reader
                exist = .ReadToFollowing(StringDecoder.DecodeString(""))
                mLicenseData.AppName = .ReadString
                exist = .ReadToFollowing(StringDecoder.DecodeString(""))
                mLicenseData.UserName = .ReadString
                exist = .ReadToFollowing(StringDecoder.DecodeString(""))
                mLicenseData.Company = .ReadString
                exist = .ReadToFollowing(StringDecoder.DecodeString(""))
                mLicenseData.Street = .ReadString
                exist = .ReadToFollowing(StringDecoder.DecodeString("SŎɛ"))
                mLicenseData.PLZ = .ReadString
                exist = .ReadToFollowing(StringDecoder.DecodeString(""))
                mLicenseData.City = .ReadString
                exist = .ReadToFollowing(StringDecoder.DecodeString("@ŉɢͫѭ"))
                mLicenseData.Email = .ReadString
                exist = .ReadToFollowing(StringDecoder.DecodeString(""))
                mLicenseData.ProductID = .ReadString
                exist = .ReadToFollowing(StringDecoder.DecodeString(""))
                mLicenseData.ActivationKey = .ReadString
                .Close()
            End With
            Return True
        Else
            Return False
        End If

    End Function

    Public Function ReadActivationKey() As String

        Dim xmlFilename As String = mAppPath + StringDecoder.DecodeString("]") + mLicFilename
        Dim exist As Boolean
        Dim reader As System.Xml.XmlReader
        Dim settings As System.Xml.XmlReaderSettings
        If My.Computer.FileSystem.FileExists(xmlFilename) Then
            reader = System.Xml.XmlReader.Create(xmlFilename, settings)
            With reader
                exist = .ReadToFollowing(StringDecoder.DecodeString(""))
                mLicenseData.ActivationKey = .ReadString
                .Close()
            End With
            Return mLicenseData.ActivationKey

        Else

            Return StringDecoder.DecodeString("")

        End If

    End Function

    Public Function ReadProductID() As String

        Dim xmlFilename As String = mAppPath + StringDecoder.DecodeString("]") + mLicFilename
        Dim exist As Boolean
        Dim reader As System.Xml.XmlReader
        Dim settings As System.Xml.XmlReaderSettings
        If My.Computer.FileSystem.FileExists(xmlFilename) Then
            reader = System.Xml.XmlReader.Create(xmlFilename, settings)
            With reader
                exist = .ReadToFollowing(StringDecoder.DecodeString(""))
                mLicenseData.ProductID = .ReadString
                .Close()
            End With
            Return mLicenseData.ProductID

        Else

            Return StringDecoder.DecodeString("")

        End If

    End Function

End Class
