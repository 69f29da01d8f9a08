Option Strict On
Option Explicit On
Option Infer On
Imports DataStorageLibrary
Imports DecoLibrary

''' <summary>
''' Extends the diver record with a photo path, a unit-display preference and a summary of the
''' diver's most recent dive, and moves it between three forms: XML nodes for the ISavableXml store,
''' SQL Server rows, and other in-memory Diver, Employee or AxEmployee objects. Property setters
''' raise NotifyPropertyChanged for their own name and also for the Ref* properties that mirror
''' them. The copy routines write backing fields directly and leave notification to
''' NotifyAllProperties. SetValuesFrom(AxDive) records the last dive, which GetRepetitiveDiveData
''' later packages, while GetDiverRiskFactorData derives flags from birth date, BMI and Sedentary.
''' Loading from XML or from a DataRow sets a failure flag when no ID results.
''' </summary>
Public Class AxEmployee
    Inherits Diver
    Implements ISavableXml

#Region "Member variables"
    Private _PicturePath As String
    Private _DisplayInImperialUnits As Boolean
    ''' <summary>
    ''' The five _LastDive_ fields summarise the most recent dive; they are filled only by
    ''' SetValuesFrom(AxDive) or LoadFromXmlNode and are read back through GetRepetitiveDiveData.
    ''' </summary>
    Private _LastDiveID As String
    Private _LastDive_SurfaceReachedTime As Date
    Private _LastDive_RepetitionGroup As String
    Private _LastDive_TotalBottomTime As Double
    Private _LastDive_LastMaxWaterDeltaP As Double
    ''' <summary>
    ''' Set by LoadFromRow only; XML loading reports through the separate XmlLoadingFailed flag of
    ''' the base class.
    ''' </summary>
    Private _LoadingFailed As Boolean
#End Region

#Region "Properties"
    ''' <summary>
    ''' Serves as the key of the ISavableXml store; both loaders treat an ID equal to Nothing (which
    ''' in VB also matches an empty string) as a failed load.
    ''' </summary>
    Public Overrides Property ID As String Implements ISavableXml.ID
        Get
            Return _ID
        End Get
        Set(value As String)
            _ID = value
            NotifyPropertyChanged(ADO.ID)
        End Set
    End Property

    ''' <summary>
    ''' Changing any name part also raises LongName and RefName, because RefName returns Name and
    ''' bound views showing the composed name must refresh; MiddleName and LastName follow the same
    ''' pattern.
    ''' </summary>
    Public Overrides Property FirstName As String
        Get
            Return _FirstName
        End Get
        Set(value As String)
            _FirstName = value
            NotifyPropertyChanged(ADO.FirstName)
            NotifyPropertyChanged(ADO.LongName)
            NotifyPropertyChanged(ADO.RefName)
        End Set
    End Property

    Public Overrides Property MiddleName As String
        Get
            Return _MiddleName
        End Get
        Set(value As String)
            _MiddleName = value
            NotifyPropertyChanged(ADO.MiddleName)
            NotifyPropertyChanged(ADO.LongName)
            NotifyPropertyChanged(ADO.RefName)
        End Set
    End Property

    Public Overrides Property LastName As String
        Get
            Return _LastName
        End Get
        Set(value As String)
            _LastName = value
            NotifyPropertyChanged(ADO.LastName)
            NotifyPropertyChanged(ADO.LongName)
            NotifyPropertyChanged(ADO.RefName)
        End Set
    End Property

    ''' <summary>
    ''' BirthDate is exposed to the store as RefTimeStamp, so both names are raised on change.
    ''' </summary>
    Public Overrides Property BirthDate As Date
        Get
            Return _BirthDate
        End Get
        Set(value As Date)
            _BirthDate = value
            NotifyPropertyChanged(ADO.BirthDate)
            NotifyPropertyChanged(ADO.RefTimeStamp)
        End Set
    End Property

    ''' <summary>
    ''' CertificateNbr doubles as RefText1, so both names are raised on change.
    ''' </summary>
    Public Overrides Property CertificateNbr As String
        Get
            Return _CertificateNbr
        End Get
        Set(value As String)
            _CertificateNbr = value
            NotifyPropertyChanged(ADO.CertificateNbr)
            NotifyPropertyChanged(ADO.RefText1)
        End Set
    End Property

    ''' <summary>
    ''' PicturePath doubles as RefText2, so both names are raised on change.
    ''' </summary>
    Public Property PicturePath As String
        Get
            Return _PicturePath
        End Get
        Set(value As String)
            _PicturePath = value
            NotifyPropertyChanged(ADO.PicturePath)
            NotifyPropertyChanged(ADO.RefText2)
        End Set
    End Property

    Public Property DisplayInImperialUnits As Boolean
        Get
            Return _DisplayInImperialUnits
        End Get
        Set(value As Boolean)
            _DisplayInImperialUnits = value
            NotifyPropertyChanged(ADO.DisplayInImperialUnits)
        End Set
    End Property

    'ISavableXml
    Public ReadOnly Property RefName As String Implements ISavableXml.RefName
        Get
            ' The four Ref* properties are read-only aliases (name, certificate number, picture
            ' path, birth date) that CreateXmlNode writes and LoadFromXmlNode reads back first, so
            ' a saved node carries these values under the Ref element names.
            Return Name
        End Get
    End Property
    Public ReadOnly Property RefText1 As String Implements ISavableXml.RefText1
        Get
            Return CertificateNbr
        End Get
    End Property
    Public ReadOnly Property RefText2 As String Implements ISavableXml.RefText2
        Get
            Return PicturePath
        End Get
    End Property
    Public ReadOnly Property RefTimeStamp As Date Implements ISavableXml.RefTimeStamp
        Get
            Return BirthDate
        End Get
    End Property

    Public ReadOnly Property LastDiveID As String
        Get
            Return _LastDiveID
        End Get
    End Property

    ''' <summary>
    ''' SR, RG, BT and DP abbreviate surface-reached time, repetition group, total bottom time and
    ''' maximum water delta-P, as the backing fields show.
    ''' </summary>
    Public ReadOnly Property LastDive_SR As Date
        Get
            Return _LastDive_SurfaceReachedTime
        End Get
    End Property

    Public ReadOnly Property LastDive_RG As String
        Get
            Return _LastDive_RepetitionGroup
        End Get
    End Property

    Public ReadOnly Property LastDive_BT As Double
        Get
            Return _LastDive_TotalBottomTime
        End Get
    End Property

    Public ReadOnly Property LastDive_DP As Double
        Get
            Return _LastDive_LastMaxWaterDeltaP
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Leaves every last-dive field at its type default until SetValuesFrom(AxDive) or an XML load
    ''' fills it.
    ''' </summary>
    Friend Sub New()
        _DisplayInImperialUnits = False
    End Sub

    ''' <summary>
    ''' DisplayInImperialUnits is not set here; LoadFromXmlNode gives it False when the element is
    ''' absent.
    ''' </summary>
    Friend Sub New(e As Xml.XmlNode)
        LoadFromXmlNode(e)
    End Sub

    ''' <summary>
    ''' Check LoadingFailed after this call; the constructor itself never throws for a missing or
    ''' unreadable column.
    ''' </summary>
    Friend Sub New(e As DataRow)
        LoadFromRow(e)
    End Sub
    ''' <summary>
    ''' Copies identity, body measurements, certificates and emergency contact from a plain Diver;
    ''' picture path and last-dive data stay empty because Diver has no such members.
    ''' </summary>
    Friend Sub New(e As Diver)
        _DisplayInImperialUnits = False

        _ID = e.ID
        _FirstName = e.FirstName
        _MiddleName = e.MiddleName
        _LastName = e.LastName
        _BirthDate = e.BirthDate
        _OtherRole = e.OtherRole

        _Weight_kg = e.Weight_kg
        _Height_cm = e.Height_cm
        _SensorToChestDistance_cm = e.SensorToChestDistance_cm
        _Standby = e.Standby
        _Sedentary = e.Sedentary

        _CertificateNbr = e.CertificateNbr
        _CertificateExpiry = e.CertificateExpiry
        _MedicalCertificateNbr = e.MedicalCertificateNbr
        _MedicalCertificateExpiry = e.MedicalCertificateExpiry

        _EmergencyContactName = e.EmergencyContactName
        _EmergencyContactPhone = e.EmergencyContactPhone
    End Sub

    ''' <summary>
    ''' Only the identity fields and OtherRole are copied from an Employee; measurements,
    ''' certificates and contacts keep their defaults.
    ''' </summary>
    Friend Sub New(e As Employee)
        _DisplayInImperialUnits = False

        _ID = e.ID
        _FirstName = e.FirstName
        _MiddleName = e.MiddleName
        _LastName = e.LastName
        _BirthDate = e.BirthDate
        _OtherRole = e.OtherRole
    End Sub

    ''' <summary>
    ''' Writes backing fields directly, so no change notifications fire; call NotifyAllProperties
    ''' afterwards when the object is bound. Last-dive data is not copied here, and a Nothing
    ''' argument leaves the object unchanged.
    ''' </summary>
    Friend Sub SetValuesFrom(e As AxEmployee)
        If e IsNot Nothing Then
            _ID = e.ID
            _FirstName = e.FirstName
            _MiddleName = e.MiddleName
            _LastName = e.LastName
            _BirthDate = e.BirthDate
            _OtherRole = e.OtherRole

            _Standby = e.Standby
            _Sedentary = e.Sedentary

            _CertificateNbr = e.CertificateNbr
            _CertificateExpiry = e.CertificateExpiry
            _MedicalCertificateNbr = e.MedicalCertificateNbr
            _MedicalCertificateExpiry = e.MedicalCertificateExpiry

            _EmergencyContactName = e.EmergencyContactName
            _EmergencyContactPhone = e.EmergencyContactPhone

            Me._Weight_kg = e.Weight_kg
            Me._Height_cm = e.Height_cm
            Me._SensorToChestDistance_cm = e.SensorToChestDistance_cm
            Me._DisplayInImperialUnits = e.DisplayInImperialUnits
            Me._PicturePath = e.PicturePath
        End If

    End Sub

    ''' <summary>
    ''' Raises a change for each property named below, including the derived LongName, RefName and
    ''' RefTimeStamp, so a UI rebinds after a bulk copy such as SetValuesFrom.
    ''' </summary>
    Friend Sub NotifyAllProperties()
        NotifyPropertyChanged(ADO.LongName)
        NotifyPropertyChanged(ADO.RefName)
        NotifyPropertyChanged(ADO.RefTimeStamp)

        NotifyPropertyChanged(ADO.ID)

        NotifyPropertyChanged(ADO.FirstName)
        NotifyPropertyChanged(ADO.MiddleName)
        NotifyPropertyChanged(ADO.LastName)
        NotifyPropertyChanged(ADO.BirthDate)

        NotifyPropertyChanged(ADO.OtherRole)

        NotifyPropertyChanged(ADO.Sedentary)

        NotifyPropertyChanged(ADO.CertificateNbr)
        NotifyPropertyChanged(ADO.CertificateExpiry)
        NotifyPropertyChanged(ADO.MedicalCertificateNbr)
        NotifyPropertyChanged(ADO.MedicalCertificateExpiry)

        NotifyPropertyChanged(ADO.EmergencyContactName)
        NotifyPropertyChanged(ADO.EmergencyContactPhone)

        NotifyPropertyChanged(ADO.Weight_kg)
        NotifyPropertyChanged(ADO.Height_cm)
        NotifyPropertyChanged(ADO.SensorToChestDistance_cm)
        NotifyPropertyChanged(ADO.DisplayInImperialUnits)

        NotifyPropertyChanged(ADO.PicturePath)

    End Sub

    ''' <summary>
    ''' Captures the dive's Rev0ID and four values from its Outline, the deco schedule's repetition
    ''' group among them, so a later dive for this diver can be planned as repetitive; Nothing
    ''' leaves the previous values in place.
    ''' </summary>
    Friend Sub SetValuesFrom(e As AxDive)
        If e IsNot Nothing Then
            With e
                Me._LastDiveID = .Rev0ID
                Me._LastDive_SurfaceReachedTime = .Outline.SurfaceReachedTime
                Me._LastDive_RepetitionGroup = .Outline.SelectedDecoSchedule.RepetitionGroup
                Me._LastDive_TotalBottomTime = .Outline.TotalBottomTime
                Me._LastDive_LastMaxWaterDeltaP = .Outline.MaxWaterDeltaP
            End With
        End If
    End Sub

    ''' <summary>
    ''' Packages the stored last-dive values; after an XML load without those elements they arrive
    ''' as MinValue, Nothing and NaN.
    ''' </summary>
    Friend Function GetRepetitiveDiveData() As RepetitiveDiveData
        Return New RepetitiveDiveData With {.LastSurfaceReached = LastDive_SR, .LastGroup = LastDive_RG, .LastBottomTime = LastDive_BT, .LastDeltaP = LastDive_DP}
    End Function

    ''' <summary>
    ''' Returns a new object each call, so age is measured against the current clock every time.
    ''' </summary>
    Friend Function GetDiverRiskFactorData() As DiverRiskFactorData
        Dim riskFactors As New DiverRiskFactorData
        ' The 18250 threshold is 50 × 365 days; TimeSpan.Days is whole days, so a span of 18251
        ' days or more sets AgeOver50 and 18250 exactly does not.
        Dim age = Now.Subtract(BirthDate)
        'More than 50
        If age.Days > 18250 Then
            riskFactors.AgeOver50 = True
        Else
            riskFactors.AgeOver50 = False
        End If

        ' The comparison is strict: a BMI of exactly 30 leaves BmiOver30 False.
        If Me.BMI > 30 Then
            riskFactors.BmiOver30 = True
        Else
            riskFactors.BmiOver30 = False
        End If

        riskFactors.Sedentary = Me.Sedentary
        Return riskFactors

    End Function
#End Region

#Region "Load from and save to XML"
    Public Overrides Function CreateXmlNode(xmlDoc As Xml.XmlDocument, nodename As String) As Xml.XmlElement
        ' The base class writes the Diver fields first; the elements below are appended to that
        ' same element.
        Dim xmlNode As Xml.XmlElement = MyBase.CreateXmlNode(xmlDoc, nodename)
        XmlUtilities.AppendChild(xmlDoc, xmlNode, RefName, ADO.RefName)
        XmlUtilities.AppendChild(xmlDoc, xmlNode, RefText1, ADO.RefText1)
        XmlUtilities.AppendChild(xmlDoc, xmlNode, RefText2, ADO.RefText2)
        ' BirthDate is saved under RefTimeStamp, CertificateNbr under RefText1 and PicturePath
        ' under RefText2; no separate elements are written for them here.
        XmlUtilities.AppendChild(xmlDoc, xmlNode, RefTimeStamp, ADO.RefTimeStamp)
        XmlUtilities.AppendChild(xmlDoc, xmlNode, DisplayInImperialUnits, ADO.DisplayInImperialUnits)

        XmlUtilities.AppendChild(xmlDoc, xmlNode, LastDiveID, ADO.LastDiveID)
        XmlUtilities.AppendChild(xmlDoc, xmlNode, LastDive_SR, ADO.LastDive_SR)
        XmlUtilities.AppendChild(xmlDoc, xmlNode, LastDive_RG, ADO.LastDive_RG)
        XmlUtilities.AppendChild(xmlDoc, xmlNode, LastDive_BT, ADO.LastDive_BT)
        XmlUtilities.AppendChild(xmlDoc, xmlNode, LastDive_DP, ADO.LastDive_DP)

        Return xmlNode
    End Function

    ''' <summary>
    ''' Reads the base fields first and stops if the base load already failed, so a rejected node
    ''' leaves the fields below untouched.
    ''' </summary>
    Protected Overrides Sub LoadFromXmlNode(ByVal node As Xml.XmlNode)
        MyBase.LoadFromXmlNode(node)
        If Not XmlLoadingFailed Then
            ' Several element names are passed, the first being the Ref element that CreateXmlNode
            ' writes; the others are further names the certificate number can be stored under.
            _CertificateNbr = XmlUtilities.LoadElement_String(CType(node, Xml.XmlElement), {ADO.RefText1, ADO.CertificateNbr, ADO.OldCertificateNbr}, Nothing)
            ' A missing birth date defaults to today at midnight, as LoadFromRow also does.
            _BirthDate = XmlUtilities.LoadElement_Date(CType(node, Xml.XmlElement), {ADO.RefTimeStamp, ADO.BirthDate}, New Date(Now.Year, Now.Month, Now.Day))
            _DisplayInImperialUnits = XmlUtilities.LoadElement_Boolean(CType(node, Xml.XmlElement), ADO.DisplayInImperialUnits, False)
            _PicturePath = XmlUtilities.LoadElement_String(CType(node, Xml.XmlElement), {ADO.RefText2, ADO.PicturePath}, Nothing)

            _LastDiveID = XmlUtilities.LoadElement_String(CType(node, Xml.XmlElement), ADO.LastDiveID, Nothing)
            ' MinValue and NaN here, and Nothing for the ID and group, mark that no previous dive
            ' is recorded.
            _LastDive_SurfaceReachedTime = XmlUtilities.LoadElement_Date(CType(node, Xml.XmlElement), ADO.LastDive_SR, DateTime.MinValue)
            _LastDive_RepetitionGroup = XmlUtilities.LoadElement_String(CType(node, Xml.XmlElement), ADO.LastDive_RG, Nothing)
            _LastDive_TotalBottomTime = XmlUtilities.LoadElement_Double(CType(node, Xml.XmlElement), ADO.LastDive_BT, Double.NaN)
            _LastDive_LastMaxWaterDeltaP = XmlUtilities.LoadElement_Double(CType(node, Xml.XmlElement), ADO.LastDive_DP, Double.NaN)
            ' An ID left as Nothing or empty after loading marks the whole XML load as failed.
            If ID = Nothing Then _XmlLoadingFailed = True
        End If
    End Sub
#End Region

#Region "Load from and save to ADO"
    ''' <summary>
    ''' True when the DataRow was Nothing or yielded no ID after LoadFromRow.
    ''' </summary>
    Friend ReadOnly Property LoadingFailed As Boolean
        Get
            Return _LoadingFailed
        End Get
    End Property

    ''' <summary>
    ''' The table has no soft-delete column: a deleted row is removed, so a loaded row is never
    ''' flagged.
    ''' </summary>
    Friend ReadOnly Property SoftDeleted As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Doubles each single quote, so O'Neil becomes O''Neil inside a quoted SQL literal; Nothing is
    ''' returned as is, and VB string concatenation then treats it as an empty string.
    ''' </summary>
    Private Shared Function SqlEscape(value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Concatenates fixed text fragments from ADO, inserting TableName into the first two, to
    ''' produce the table-creation script; nothing is read from the instance.
    ''' </summary>
    Friend Shared Function GetInstructionsForTable(TableName As String) As String
        Dim sb As New Text.StringBuilder
        sb.Append(ADO.InstructionsForCreatingTable1 & TableName & ADO.InstructionsForCreatingTable1A)
        sb.Append(ADO.InstructionsForCreatingTable2 & TableName & ADO.InstructionsForCreatingTable2A)
        sb.Append(ADO.InstructionsForCreatingTable3)
        sb.Append(ADO.InstructionsForCreatingTable4)
        sb.Append(ADO.InstructionsForCreatingTable5)
        sb.Append(ADO.InstructionsForCreatingTable6)
        sb.Append(ADO.InstructionsForCreatingTable7)
        sb.Append(ADO.InstructionsForCreatingTable8)
        sb.Append(ADO.InstructionsForCreatingTable9)
        sb.Append(ADO.InstructionsForCreatingTable10)
        sb.Append(ADO.InstructionsForCreatingTable11)
        sb.Append(ADO.InstructionsForCreatingTable12)
        sb.Append(ADO.InstructionsForCreatingTable13)
        sb.Append(ADO.InstructionsForCreatingTable14)
        sb.Append(ADO.InstructionsForCreatingTable15)
        sb.Append(ADO.InstructionsForCreatingTable16)
        sb.Append(ADO.InstructionsForCreatingTable17)
        sb.Append(ADO.InstructionsForCreatingTable18)
        sb.Append(ADO.InstructionsForCreatingTable19)
        sb.Append(ADO.InstructionsForCreatingTable20)
        sb.Append(ADO.InstructionsForCreatingTable21)
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Produces two statements: sbInstructions carries the text columns as escaped literals, and
    ''' sbParameters carries the date, number and bit columns as SqlParameters in Parameters. Both
    ''' end by naming this ID, so the caller needs them together.
    ''' </summary>
    Friend Sub GetSaveNewInstructions(TableName As String, ByRef sbInstructions As String, ByRef sbParameters As String, ByRef Parameters As List(Of SqlClient.SqlParameter))
        Dim sbq1 As New Text.StringBuilder
        sbq1.Append(ADO.SaveNewInstructions1 & TableName)
        sbq1.Append(ADO.SaveNewInstructions2)
        sbq1.Append(ADO.SaveNewInstructions3)
        sbq1.Append(ADO.SaveNewInstructions4)
        sbq1.Append(ADO.SaveNewInstructions5)
        sbq1.Append(ADO.SaveNewInstructions6)
        sbq1.Append(ADO.SaveNewInstructions7)
        sbq1.Append(ADO.SaveNewInstructions8)
        sbq1.Append(ADO.SaveNewInstructions9)
        sbq1.Append(ADO.SaveNewInstructions10)
        sbq1.Append(ADO.SaveNewInstructions11)
        ' Each text value is wrapped between SqlValue and a closing fragment; only the last uses
        ' the variant with a trailing comma.
        sbq1.Append(ADO.SqlValue & SqlEscape(ID) & ADO.ClosingParentheses)
        sbq1.Append(ADO.SqlValue & SqlEscape(FirstName) & ADO.ClosingParentheses)
        sbq1.Append(ADO.SqlValue & SqlEscape(MiddleName) & ADO.ClosingParentheses)
        sbq1.Append(ADO.SqlValue & SqlEscape(LastName) & ADO.ClosingParentheses)
        sbq1.Append(ADO.SqlValue & SqlEscape(OtherRole) & ADO.ClosingParentheses)
        sbq1.Append(ADO.SqlValue & SqlEscape(CertificateNbr) & ADO.ClosingParentheses)
        sbq1.Append(ADO.SqlValue & SqlEscape(MedicalCertificateNbr) & ADO.ClosingParentheses)
        sbq1.Append(ADO.SqlValue & SqlEscape(EmergencyContactName) & ADO.ClosingParentheses)
        sbq1.Append(ADO.SqlValue & SqlEscape(EmergencyContactPhone) & ADO.ClosingParenthesesWithComma)
        sbInstructions = sbq1.ToString

        Dim sbq2 As New Text.StringBuilder
        ' The caller's list is cleared and refilled, so parameters from an earlier call do not
        ' carry over.
        Parameters.Clear()
        sbq2.Append(ADO.InsertInTable & TableName & ADO.ColumnNames)
        sbq2.Append(ADO.BirthDateColumn)
        ' Each column fragment is appended just before its parameter is created, keeping the
        ' statement text and the parameter list in the same order. Date parameters keep only the
        ' date part, Float holds the doubles and Bit the booleans.
        Dim BirthDate_p As New SqlClient.SqlParameter(ADO.BirthDate_p, SqlDbType.Date)
        BirthDate_p.SqlValue = BirthDate
        Parameters.Add(BirthDate_p)

        sbq2.Append(ADO.CertificateExpiryColumn)
        Dim CertificateExpiry_p As New SqlClient.SqlParameter(ADO.CertificateExpiry_p, SqlDbType.Date)
        CertificateExpiry_p.SqlValue = CertificateExpiry
        Parameters.Add(CertificateExpiry_p)

        sbq2.Append(ADO.MedicalCertificateExpiryColumn)
        Dim MedCertificateExpiry_p As New SqlClient.SqlParameter(ADO.MedCertificateExpiry_p, SqlDbType.Date)
        MedCertificateExpiry_p.SqlValue = MedicalCertificateExpiry
        Parameters.Add(MedCertificateExpiry_p)

        sbq2.Append(ADO.Weight)
        Dim Weight_kg_p As New SqlClient.SqlParameter(ADO.Weight_kg_p, SqlDbType.Float)
        Weight_kg_p.SqlValue = Weight_kg
        Parameters.Add(Weight_kg_p)

        sbq2.Append(ADO.Height)
        Dim Height_cm_p As New SqlClient.SqlParameter(ADO.Height_cm_p, SqlDbType.Float)
        Height_cm_p.SqlValue = Height_cm
        Parameters.Add(Height_cm_p)

        sbq2.Append(ADO.SensorToChestDistance)
        Dim SensorToChestDistance_cm_p As New SqlClient.SqlParameter(ADO.SensorToChestDistance_cm_p, SqlDbType.Float)
        SensorToChestDistance_cm_p.SqlValue = SensorToChestDistance_cm
        Parameters.Add(SensorToChestDistance_cm_p)

        sbq2.Append(ADO.StandbyColumn)
        Dim Standby_p As New SqlClient.SqlParameter(ADO.Standby_p, SqlDbType.Bit)
        Standby_p.SqlValue = Standby
        Parameters.Add(Standby_p)

        sbq2.Append(ADO.SedentaryColumn)
        Dim Sedentary_p As New SqlClient.SqlParameter(ADO.Sedentary_p, SqlDbType.Bit)
        Sedentary_p.SqlValue = Sedentary
        Parameters.Add(Sedentary_p)

        ' Ends the parameterised statement with the escaped ID that identifies the row.
        sbq2.Append(ADO.GoEmployeeID & SqlEscape(ID))
        sbParameters = sbq2.ToString
    End Sub

    ''' <summary>
    ''' Builds one statement for an existing row: text columns as escaped literals, then the same
    ''' typed parameters as GetSaveNewInstructions, closed by a condition on the escaped ID.
    ''' </summary>
    Friend Sub GetSaveInstructions(TableName As String, ByRef sbInstructions As String, ByRef Parameters As List(Of SqlClient.SqlParameter))
        Dim sbq1 As New Text.StringBuilder

        Parameters.Clear()
        ' Parameters is cleared first, as in GetSaveNewInstructions.
        sbq1.Append(ADO.InsertInTable & TableName & ADO.ColumnNames)
        sbq1.Append(ADO.UpdateFirstName & SqlEscape(FirstName) & ADO.ClosingParentheses)
        sbq1.Append(ADO.UpdateMiddleName & SqlEscape(MiddleName) & ADO.ClosingParentheses)
        sbq1.Append(ADO.UpdateLastName & SqlEscape(LastName) & ADO.ClosingParentheses)
        sbq1.Append(ADO.UpdateOtherRole & SqlEscape(OtherRole) & ADO.ClosingParentheses)
        sbq1.Append(ADO.UpdateCertificateNbr & SqlEscape(CertificateNbr) & ADO.ClosingParentheses)
        sbq1.Append(ADO.UpdateMedicalCertificateNbr & SqlEscape(MedicalCertificateNbr) & ADO.ClosingParentheses)
        sbq1.Append(ADO.UpdateEmergencyContactName & SqlEscape(EmergencyContactName) & ADO.ClosingParentheses)
        sbq1.Append(ADO.UpdateEmergencyContactPhone & SqlEscape(EmergencyContactPhone) & ADO.ClosingParentheses)
        sbq1.Append(ADO.BirthDateColumn)
        Dim BirthDate_p As New SqlClient.SqlParameter(ADO.BirthDate_p, SqlDbType.Date)
        BirthDate_p.SqlValue = BirthDate
        Parameters.Add(BirthDate_p)

        sbq1.Append(ADO.CertificateExpiryColumn)
        Dim CertificateExpiry_p As New SqlClient.SqlParameter(ADO.CertificateExpiry_p, SqlDbType.Date)
        CertificateExpiry_p.SqlValue = CertificateExpiry
        Parameters.Add(CertificateExpiry_p)

        sbq1.Append(ADO.MedicalCertificateExpiryColumn)
        Dim MedCertificateExpiry_p As New SqlClient.SqlParameter(ADO.MedCertificateExpiry_p, SqlDbType.Date)
        MedCertificateExpiry_p.SqlValue = MedicalCertificateExpiry
        Parameters.Add(MedCertificateExpiry_p)

        sbq1.Append(ADO.Weight)
        Dim Weight_kg_p As New SqlClient.SqlParameter(ADO.Weight_kg_p, SqlDbType.Float)
        Weight_kg_p.SqlValue = Weight_kg
        Parameters.Add(Weight_kg_p)

        sbq1.Append(ADO.Height)
        Dim Height_cm_p As New SqlClient.SqlParameter(ADO.Height_cm_p, SqlDbType.Float)
        Height_cm_p.SqlValue = Height_cm
        Parameters.Add(Height_cm_p)

        sbq1.Append(ADO.SensorToChestDistance)
        Dim SensorToChestDistance_cm_p As New SqlClient.SqlParameter(ADO.SensorToChestDistance_cm_p, SqlDbType.Float)
        SensorToChestDistance_cm_p.SqlValue = SensorToChestDistance_cm
        Parameters.Add(SensorToChestDistance_cm_p)

        sbq1.Append(ADO.StandbyColumn)
        Dim Standby_p As New SqlClient.SqlParameter(ADO.Standby_p, SqlDbType.Bit)
        Standby_p.SqlValue = Standby
        Parameters.Add(Standby_p)

        sbq1.Append(ADO.SedentaryColumn)
        Dim Sedentary_p As New SqlClient.SqlParameter(ADO.Sedentary_p, SqlDbType.Bit)
        Sedentary_p.SqlValue = Sedentary
        Parameters.Add(Sedentary_p)

        ' The row is selected by this object's ID, so ID must already be set when this is called.
        sbq1.Append(ADO.WhereEmployeeID & SqlEscape(ID))
        sbInstructions = sbq1.ToString
    End Sub

    ''' <summary>
    ''' Every column is read in its own Try block: a missing column, a DBNull (CStr, CDate and CDbl
    ''' all throw on it) or a bad value leaves that field at its previous value, and the rest still
    ''' load.
    ''' </summary>
    Friend Sub LoadFromRow(e As DataRow)
        _LoadingFailed = False

        ' A Nothing row sets the flag and returns before any field is touched.
        If e Is Nothing Then
            _LoadingFailed = True
            Exit Sub
        End If

        Try
            _ID = CStr(e.Item(ADO.ID))
        Catch ex As Exception
        End Try
        Try
            _FirstName = CStr(e.Item(ADO.FirstName))
        Catch ex As Exception
        End Try
        Try
            _MiddleName = CStr(e.Item(ADO.MiddleName))
        Catch ex As Exception
        End Try
        Try
            _LastName = CStr(e.Item(ADO.LastName))
        Catch ex As Exception
        End Try
        Try
            ' Goes through the OtherRole property rather than a backing field, unlike the other
            ' columns here.
            OtherRole = CStr(e.Item(ADO.OtherRole))
        Catch ex As Exception
        End Try

        Try
            _BirthDate = CDate(e.Item(ADO.BirthDate))
        Catch ex As Exception
        End Try
        ' An unreadable or empty date stays at Date's default (Nothing), which is then replaced by
        ' today at midnight; the two certificate expiry dates below follow the same rule.
        If BirthDate = Nothing Then _BirthDate = New Date(Now.Year, Now.Month, Now.Day)

        Try
            _CertificateNbr = CStr(e.Item(ADO.CertificateNbr))
        Catch ex As Exception
        End Try
        Try
            _CertificateExpiry = CDate(e.Item(ADO.CertificateExpiry))
        Catch ex As Exception
        End Try
        If CertificateExpiry = Nothing Then _CertificateExpiry = New Date(Now.Year, Now.Month, Now.Day)

        Try
            _MedicalCertificateNbr = CStr(e.Item(ADO.MedicalCertificateNbr))
        Catch ex As Exception
        End Try
        Try
            _MedicalCertificateExpiry = CDate(e.Item(ADO.MedicalCertificateExpiry))
        Catch ex As Exception
        End Try
        If MedicalCertificateExpiry = Nothing Then _MedicalCertificateExpiry = New Date(Now.Year, Now.Month, Now.Day)

        Try
            _Weight_kg = CDbl(e.Item(ADO.Weight_kg))
        Catch ex As Exception
        End Try
        ' The 75 kg and 180 cm fallbacks apply only when the field is still NaN after the read,
        ' not when the previous value came through.
        If Double.IsNaN(Weight_kg) Then _Weight_kg = 75

        Try
            _Height_cm = CDbl(e.Item(ADO.Height_cm))
        Catch ex As Exception
        End Try
        If Double.IsNaN(Height_cm) Then _Height_cm = 180

        Try
            _Standby = CBool(e.Item(ADO.Standby))
        Catch ex As Exception
        End Try
        Try
            _Sedentary = CBool(e.Item(ADO.Sedentary))
        Catch ex As Exception
        End Try
        Try
            _SensorToChestDistance_cm = CDbl(e.Item(ADO.SensorToChestDistance_cm))
        Catch ex As Exception
        End Try
        ' A NaN sensor distance falls back to 0.
        If Double.IsNaN(SensorToChestDistance_cm) Then _SensorToChestDistance_cm = 0

        Try
            _EmergencyContactName = CStr(e.Item(ADO.EmergencyContactName))
        Catch ex As Exception
        End Try
        Try
            _EmergencyContactPhone = CStr(e.Item(ADO.EmergencyContactPhone))
        Catch ex As Exception
        End Try

        ' A row that yielded no ID counts as a failed load even if other columns were read.
        If ID = Nothing Then
            _LoadingFailed = True
        End If
    End Sub
#End Region

End Class
