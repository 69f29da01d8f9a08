' Extends Employee with a diver's body measurements, duty flags, certificate and medical
' certificate details and emergency contact, and each setter raises a change notice. Weight,
' height and sensor-to-chest distance are clamped to fixed ranges both in their setters and after
' loading from XML, because loading and copying write the fields directly and skip the setters.
' CreateXmlNode and LoadFromXmlNode first let Employee write or read its own part of the node,
' then handle the diver elements, which are named after the properties. ClonetoDiver and
' CopyFromDiver copy the ID, name, birth date and role members together with every Diver field in
' a single step.
Imports System.Windows.Forms
Imports System.Windows
Imports System.Xml
Imports DataStorageLibrary

Public Class Diver
    Inherits Employee
    Implements IXmlObject

#Region "Fields"
    ''' <summary>
    ''' Bounds for Weight_kg and Height_cm. MAXHEIGHTCM also limits SensorToChestDistance_cm on both
    ''' sides, giving it a range of -300 to 300 cm.
    ''' </summary>
    Public Const MAXWEIGHTKG As Double = 300
    Public Const MINWEIGHTKG As Double = 20
    Public Const MAXHEIGHTCM As Double = 300
    Public Const MINHEIGHTCM As Double = 50
    Protected _Weight_kg As Double
    Protected _Height_cm As Double
    Protected _SensorToChestDistance_cm As Double
    Protected _Standby As Boolean
    Protected _Sedentary As Boolean
    Protected _CertificateNbr As String
    Protected _CertificateExpiry As Date
    Protected _MedicalCertificateNbr As String
    Protected _MedicalCertificateExpiry As Date
    Protected _EmergencyContactName As String
    Protected _EmergencyContactPhone As String
#End Region

#Region "Properties"
    Public Property Weight_kg As Double
        Get
            Return _Weight_kg
        End Get
        Set(value As Double)
            ' The value is stored first and then clamped: for example, 350 is kept as 300 and 10
            ' is kept as 20. NaN fails both comparisons and is stored unchanged.
            _Weight_kg = value
            If _Weight_kg > MAXWEIGHTKG Then _Weight_kg = MAXWEIGHTKG
            If _Weight_kg < MINWEIGHTKG Then _Weight_kg = MINWEIGHTKG
            NotifyPropertyChanged(NameOf(Weight_kg))
            ' BMI is derived from weight and height, so a change to either one is announced for
            ' BMI too.
            NotifyPropertyChanged(NameOf(BMI))
        End Set
    End Property
    Public Property Height_cm As Double
        Get
            Return _Height_cm
        End Get
        Set(value As Double)
            _Height_cm = value
            If _Height_cm > MAXHEIGHTCM Then _Height_cm = MAXHEIGHTCM
            If _Height_cm < MINHEIGHTCM Then _Height_cm = MINHEIGHTCM
            NotifyPropertyChanged(NameOf(Height_cm))
            NotifyPropertyChanged(NameOf(BMI))
        End Set
    End Property
    Public Property SensorToChestDistance_cm As Double
        Get
            Return _SensorToChestDistance_cm
        End Get
        Set(value As Double)
            ' Unlike height, this distance may be negative: -400 is stored as -300, and 0 passes
            ' unchanged.
            _SensorToChestDistance_cm = value
            If _SensorToChestDistance_cm > MAXHEIGHTCM Then _SensorToChestDistance_cm = MAXHEIGHTCM
            If _SensorToChestDistance_cm < -MAXHEIGHTCM Then _SensorToChestDistance_cm = -MAXHEIGHTCM
            NotifyPropertyChanged(NameOf(SensorToChestDistance_cm))
        End Set
    End Property
    Public Property Standby As Boolean
        Get
            Return _Standby
        End Get
        Set(value As Boolean)
            _Standby = value
            NotifyPropertyChanged(NameOf(Standby))
        End Set
    End Property
    Public Property Sedentary As Boolean
        Get
            Return _Sedentary
        End Get
        Set(value As Boolean)
            _Sedentary = value
            NotifyPropertyChanged(NameOf(Sedentary))
        End Set
    End Property
    Public ReadOnly Property BMI As Double
        Get
            ' Computed on every read from the already clamped weight and height. Nothing is
            ' cached, so only the BMI notices raised in the two setters keep bound views current.
            Return ConversionUtilities.BMI_Calculator(Weight_kg, Height_cm)
        End Get
    End Property
    Public Overridable Property CertificateNbr As String
        Get
            Return _CertificateNbr
        End Get
        Set(value As String)
            _CertificateNbr = value
            NotifyPropertyChanged(NameOf(CertificateNbr))
        End Set
    End Property
    Public Property CertificateExpiry As Date
        Get
            Return _CertificateExpiry
        End Get
        Set(value As Date)
            _CertificateExpiry = value
            NotifyPropertyChanged(NameOf(CertificateExpiry))
        End Set
    End Property
    Public Property MedicalCertificateNbr As String
        Get
            Return _MedicalCertificateNbr
        End Get
        Set(value As String)
            _MedicalCertificateNbr = value
            NotifyPropertyChanged(NameOf(MedicalCertificateNbr))
        End Set
    End Property
    Public Property MedicalCertificateExpiry As Date
        Get
            Return _MedicalCertificateExpiry
        End Get
        Set(value As Date)
            _MedicalCertificateExpiry = value
            NotifyPropertyChanged(NameOf(MedicalCertificateExpiry))
        End Set
    End Property
    Public Property EmergencyContactName As String
        Get
            Return _EmergencyContactName
        End Get
        Set(value As String)
            _EmergencyContactName = value
            NotifyPropertyChanged(NameOf(EmergencyContactName))
        End Set
    End Property
    Public Property EmergencyContactPhone As String
        Get
            Return _EmergencyContactPhone
        End Get
        Set(value As String)
            _EmergencyContactPhone = value
            NotifyPropertyChanged(NameOf(EmergencyContactPhone))
        End Set
    End Property
#End Region

#Region "Load and Save Diver From XML"

    Public Sub New()
        MyBase.New()
        _Weight_kg = 75
        _Height_cm = 180
        _SensorToChestDistance_cm = 0
        ' Both expiry dates default to today at midnight, because the date is built from year,
        ' month and day only and the time of day is dropped.
        _CertificateExpiry = New Date(Now.Year, Now.Month, Now.Day)
        _MedicalCertificateExpiry = New Date(Now.Year, Now.Month, Now.Day)
    End Sub

    ''' <summary>
    ''' No defaults are assigned before loading. If the Employee part fails, the diver fields keep
    ''' their type defaults (0 for weight and height) instead of 75 and 180.
    ''' </summary>
    Public Sub New(ByVal node As XmlNode)
        MyBase.New()
        LoadFromXmlNode(node)
    End Sub
    Friend Function ClonetoDiver() As Diver
        ' The object initializer assigns backing fields, so the copy gets its values without
        ' clamping or change notices. It overwrites the defaults that the parameterless
        ' constructor has just set.
        Return New Diver With {._ID = ID, ._FirstName = FirstName, ._MiddleName = MiddleName, ._LastName = LastName,
            ._BirthDate = BirthDate, ._OtherRole = OtherRole, ._Weight_kg = Weight_kg, ._Height_cm = Height_cm,
            ._SensorToChestDistance_cm = SensorToChestDistance_cm, ._Standby = Standby, ._Sedentary = Sedentary,
            ._CertificateNbr = CertificateNbr, ._CertificateExpiry = CertificateExpiry,
            ._MedicalCertificateNbr = MedicalCertificateNbr, ._MedicalCertificateExpiry = MedicalCertificateExpiry,
            ._EmergencyContactName = EmergencyContactName, ._EmergencyContactPhone = EmergencyContactPhone}
    End Function
    Friend Sub CopyFromDiver(ByVal diver As Diver)
        ' A Nothing source leaves this instance unchanged. The Diver fields are written directly,
        ' so no PropertyChanged is raised here and bound views do not refresh by themselves.
        If diver Is Nothing Then Exit Sub
        With diver
            _ID = .ID
            _FirstName = .FirstName
            _MiddleName = .MiddleName
            _LastName = .LastName
            _BirthDate = .BirthDate
            _OtherRole = .OtherRole
            _Standby = .Standby
            _Sedentary = .Sedentary
            _CertificateNbr = .CertificateNbr
            _CertificateExpiry = .CertificateExpiry
            _MedicalCertificateNbr = .MedicalCertificateNbr
            _MedicalCertificateExpiry = .MedicalCertificateExpiry
            _EmergencyContactName = .EmergencyContactName
            _EmergencyContactPhone = .EmergencyContactPhone
            _Weight_kg = .Weight_kg
            _Height_cm = .Height_cm
            _SensorToChestDistance_cm = .SensorToChestDistance_cm
        End With
    End Sub

    Public Overrides Function CreateXmlNode(ByVal xmlDoc As System.Xml.XmlDocument, ByVal nodename As String) As System.Xml.XmlElement
        ' Employee writes its part first and returns the element. The diver values are then
        ' appended to it as children named after the properties, which are the same names
        ' LoadFromXmlNode looks up.
        Dim nde As XmlElement = CreateEmployeeNode(xmlDoc, nodename)
        AppendChild(xmlDoc, nde, Weight_kg, NameOf(Weight_kg))
        AppendChild(xmlDoc, nde, Height_cm, NameOf(Height_cm))
        AppendChild(xmlDoc, nde, SensorToChestDistance_cm, NameOf(SensorToChestDistance_cm))
        AppendChild(xmlDoc, nde, Standby, NameOf(Standby))
        AppendChild(xmlDoc, nde, Sedentary, NameOf(Sedentary))
        AppendChild(xmlDoc, nde, CertificateNbr, NameOf(CertificateNbr))
        AppendChild(xmlDoc, nde, CertificateExpiry, NameOf(CertificateExpiry))
        AppendChild(xmlDoc, nde, MedicalCertificateNbr, NameOf(MedicalCertificateNbr))
        AppendChild(xmlDoc, nde, MedicalCertificateExpiry, NameOf(MedicalCertificateExpiry))
        AppendChild(xmlDoc, nde, EmergencyContactName, NameOf(EmergencyContactName))
        AppendChild(xmlDoc, nde, EmergencyContactPhone, NameOf(EmergencyContactPhone))
        Return nde
    End Function

    Protected Overrides Sub LoadFromXmlNode(ByVal node As System.Xml.XmlNode)
        MyBase.LoadFromXmlNode(node)
        ' If the Employee part flagged the load as failed, no diver element is read at all.
        If Not XmlLoadingFailed Then
            With CType(node, XmlElement)
                ' Missing elements fall back to the constructor's defaults: 75 kg, 180 cm, not on
                ' standby, not sedentary, and today's date for both expiry dates.
                Me._Weight_kg = LoadElement_Double(node, NameOf(Weight_kg), 75)
                Me._Height_cm = LoadElement_Double(node, NameOf(Height_cm), 180)
                Me._Standby = LoadElement_Boolean(node, NameOf(Standby), False)
                Me._Sedentary = LoadElement_Boolean(node, NameOf(Sedentary), False)
                Me._SensorToChestDistance_cm = LoadElement_Double(node, NameOf(SensorToChestDistance_cm))
                Me._CertificateNbr = LoadElement_String(node, NameOf(CertificateNbr))
                Me._CertificateExpiry = LoadElement_Date(node, NameOf(CertificateExpiry), New Date(Now.Year, Now.Month, Now.Day))
                Me._MedicalCertificateNbr = LoadElement_String(node, NameOf(MedicalCertificateNbr))
                Me._MedicalCertificateExpiry = LoadElement_Date(node, NameOf(MedicalCertificateExpiry), New Date(Now.Year, Now.Month, Now.Day))
                Me._EmergencyContactName = LoadElement_String(node, NameOf(EmergencyContactName))
                Me._EmergencyContactPhone = LoadElement_String(node, NameOf(EmergencyContactPhone))



                ' Repeats the setter clamping because the fields above were written directly; for
                ' example, a saved weight of 500 is read back as 300.
                If _Weight_kg > MAXWEIGHTKG Then _Weight_kg = MAXWEIGHTKG
                If _Weight_kg < MINWEIGHTKG Then _Weight_kg = MINWEIGHTKG
                If _Height_cm > MAXHEIGHTCM Then _Height_cm = MAXHEIGHTCM
                If _Height_cm < MINHEIGHTCM Then _Height_cm = MINHEIGHTCM
                If _SensorToChestDistance_cm > MAXHEIGHTCM Then _SensorToChestDistance_cm = MAXHEIGHTCM
                If _SensorToChestDistance_cm < -MAXHEIGHTCM Then _SensorToChestDistance_cm = -MAXHEIGHTCM
            End With
        End If
    End Sub

#End Region

End Class
