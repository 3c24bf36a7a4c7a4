''' <summary>
''' Defines the application's settings model and stores it as an indented XML file in a shared
''' folder, named after the product. AppSettings is the root. Its folder constructor builds the file
''' path and records it in a shared AppMethodHelper field. If the file exists, the constructor loads
''' it through XmlSerializer. Save writes the whole object graph back by way of a temporary ".new"
''' file. The root holds a list of QBFileInfo connection records, a log retention number and a list
''' of MeadowEntity records. Each MeadowEntity carries IDs, nullable flags, last-processed dates and
''' cross-reference lists of ProductXref, PaymentXref and MeadowXref rows. The remaining classes are
''' property bags whose parameterless constructors and read/write properties let XmlSerializer
''' rebuild them from the file.
''' </summary>
Public Class AppClassHelper
    ''' <summary>
    ''' Root of the XML file. XmlSerializer maps each public read/write property to an element of
    ''' the same name. Renaming a property changes the file format, and an existing file's old
    ''' element would no longer fill the renamed property.
    ''' </summary>
    Public Class AppSettings
        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor, and declaring New(sharedFolder)
        ''' removes the implicit one. This one also gives a fresh object empty lists instead of
        ''' Nothing, so isEmpty and GetQBFile can run on it straight away.
        ''' </summary>
        Public Sub New()
            QBOFileInfoList = New List(Of QBFileInfo)
            LogFileRetention = 0
            MeadowEntitySettings = New List(Of MeadowEntity)
        End Sub
        ''' <summary>
        ''' This constructor does not chain to New(), so the fields of Me are set only by the copy
        ''' at the end. A missing file yields empty lists and a retention of 0, a readable file
        ''' yields its saved values, and an unrecognised file leaves the lists as Nothing.
        ''' </summary>
        Public Sub New(sharedFolder As String)
            Dim loadedSettings As AppSettings = New AppSettings()
            ' Combine joins the folder and "<ProductName>.XML". For example, sharedFolder
            ' "D:\Share" and product name "App" give "D:\Share\App.XML". The shared field is set
            ' before the existence check, so it holds the path even when no file exists yet.
            AppMethodHelper.strXMLAppSettingsFullFileName = IO.Path.Combine(sharedFolder, My.Application.Info.ProductName & ".XML")

            ' When the file is absent, loadedSettings keeps the fresh New() instance from above.
            ' That instance's empty lists are then copied into Me.
            If IO.File.Exists(AppMethodHelper.strXMLAppSettingsFullFileName) Then
                ' Open, read and XML parse errors are not caught here and propagate to whoever
                ' constructs AppSettings with a folder.
                loadedSettings = Deserialize(Of AppSettings)(AppMethodHelper.strXMLAppSettingsFullFileName)
            End If

            ' Deserialize returns Nothing when the file's root element is not the one the
            ' serializer expects. In that case nothing is copied, both lists on Me stay Nothing
            ' and isEmpty returns True.
            If Not loadedSettings Is Nothing Then
                ' These are reference assignments, so Me takes over the list instances built
                ' during deserialization rather than copies of them.
                QBOFileInfoList = loadedSettings.QBOFileInfoList
                LogFileRetention = loadedSettings.LogFileRetention
                MeadowEntitySettings = loadedSettings.MeadowEntitySettings
            End If
        End Sub
        ''' <summary>
        ''' Returns True when either list is Nothing or has no items, so both lists must hold
        ''' entries for the result to be False. For example, one QBFileInfo and zero MeadowEntity
        ''' records give True. Or evaluates both sides, but each side checks for Nothing with OrElse
        ''' before reading Count, so Nothing lists do not throw.
        ''' </summary>
        Public Function isEmpty() As Boolean
            If (_qboFileInfoList Is Nothing OrElse _qboFileInfoList.Count = 0) Or (_meadowEntitySettings Is Nothing OrElse MeadowEntitySettings.Count = 0) Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' The temporary file path is FullFileName with ".new" appended, for example "App.XML.new"
        ''' beside "App.XML".
        ''' </summary>
        Public Sub Save(ByVal FullFileName As String)
            Try
                ' The settings are written to a new file first, and the old file is replaced only
                ' once that has succeeded. If Serialize throws, the old file is kept.
                Serialize(Of AppSettings)(Me, FullFileName & ".new")
                ' The old file is deleted before the move because File.Move throws when the
                ' destination already exists.
                If IO.File.Exists(FullFileName) Then
                    'delete the current config file
                    IO.File.Delete(FullFileName)
                End If

                ' If the move fails after the delete has succeeded, the saved settings exist only
                ' in the ".new" file until a later Save.
                IO.File.Move(FullFileName & ".new", FullFileName)
            Catch ex As Exception
                ' Callers receive a plain Exception that carries only the original message text.
                ' The original exception is not attached as InnerException, so its type and stack
                ' trace are not passed on.
                Throw New Exception("Error saving the updated Settings data: " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Serializes the whole object graph of obj to the given path, creating or overwriting that
        ''' file. Save calls it only with the temporary ".new" path.
        ''' </summary>
        Private Sub Serialize(Of T)(ByVal obj As T, ByVal sConfigFilePath As String)
            Dim xmlSerial As New System.Xml.Serialization.XmlSerializer(GetType(T))
            'write the new settings to the config file
            Dim xmlSettings As New System.Xml.XmlWriterSettings()
            ' Indent writes one element per line with nesting, so the file can be read and edited
            ' by hand.
            xmlSettings.Indent = True
            ' CloseOutput has the writer close its underlying output when it is closed. The file
            ' is therefore released before Save deletes and moves files.
            xmlSettings.CloseOutput = True
            Using xmlWriter = System.Xml.XmlWriter.Create(sConfigFilePath, xmlSettings)
                xmlSerial.Serialize(xmlWriter, obj)
                ' Flush and Close run inside the Using block, and the Dispose at End Using then
                ' repeats the close without effect.
                xmlWriter.Flush()
                xmlWriter.Close()
            End Using
        End Sub
        ''' <summary>
        ''' Reads one T from the file, or returns Nothing when the root element does not match what
        ''' the serializer for T expects. Malformed XML raises an exception instead of returning
        ''' Nothing.
        ''' </summary>
        Private Function Deserialize(Of T)(ByVal sConfigFilePath As String) As T
            Dim xmlSerial As New System.Xml.Serialization.XmlSerializer(GetType(T))
            'read in the config xml file.
            ' Opened for reading only, and closed by Using when the file does not deserialize.
            Using fs As New System.IO.FileStream(sConfigFilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                ' The reader wraps the stream opened above, so the serializer reads directly from
                ' the file.
                Dim reader As New System.Xml.XmlTextReader(fs)
                'if the xml file is ready to deserialze...deserialze it. Otherwise return nothing.
                If xmlSerial.CanDeserialize(reader) Then
                    Dim setting As T = xmlSerial.Deserialize(reader)
                    ' Closing the reader also closes fs. The dispose by Using afterwards has
                    ' nothing left to release.
                    reader.Close()
                    Return setting
                Else
                    reader.Close()
                    Return Nothing
                End If
            End Using
        End Function
        ''' <summary>
        ''' Looks up a connection record by Id. It always returns an object and never Nothing: a
        ''' default QBFileInfo stands in for a miss. A miss means the Id is empty, no entry matches,
        ''' or more than one entry matches.
        ''' </summary>
        Public Function GetQBFile(qbID As Guid) As QBFileInfo
            Dim qbFile As New QBFileInfo()
            ' Guid.Empty skips the search and returns the default record, so the empty Guid never
            ' matches a stored entry.
            If qbID <> Guid.Empty Then
                ' qb.Id is a Guid? compared with a Guid. An entry whose Id is Nothing gives a
                ' Nothing comparison, which Where treats as no match. If the list itself is
                ' Nothing, the query throws once Count enumerates it.
                Dim qbInfos = From qb As QBFileInfo In _qboFileInfoList Where qb.Id = qbID
                ' Exactly one match is required. Two entries with the same Id give a Count of 2,
                ' so the default record is returned. Count and Single each enumerate the query,
                ' which runs the filter twice.
                If qbInfos.Count = 1 Then
                    qbFile = qbInfos.Single()
                End If
            End If
            ' A caller can tell a miss from a hit by Id. A hit has Id equal to qbID, while the
            ' default record has Id Nothing, empty strings and Active True.
            Return qbFile
        End Function

        ''' <summary>
        ''' Accessed directly by isEmpty and GetQBFile, and through QBOFileInfoList by the
        ''' serializer and the constructors.
        ''' </summary>
        Private _qboFileInfoList As List(Of QBFileInfo)
        Public Property QBOFileInfoList() As List(Of QBFileInfo)
            Get
                Return _qboFileInfoList
            End Get
            Set(value As List(Of QBFileInfo))
                _qboFileInfoList = value
            End Set
        End Property
        ''' <summary>
        ''' Starts at 0 and is saved as an integer element. No range or sign is checked anywhere in
        ''' this class.
        ''' </summary>
        Private _logFileRetention As Integer
        Public Property LogFileRetention() As Integer
            Get
                Return _logFileRetention
            End Get
            Set(value As Integer)
                _logFileRetention = value
            End Set
        End Property
        ''' <summary>
        ''' Holds one MeadowEntity per configured entity. isEmpty treats an empty or Nothing list as
        ''' unconfigured.
        ''' </summary>
        Private _meadowEntitySettings As List(Of MeadowEntity)
        Public Property MeadowEntitySettings() As List(Of MeadowEntity)
            Get
                Return _meadowEntitySettings
            End Get
            Set(value As List(Of MeadowEntity))
                _meadowEntitySettings = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One saved connection record. Only records whose Id has a value can be found by GetQBFile.
    ''' </summary>
    Public Class QBFileInfo
        ''' <summary>
        ''' Starts as Nothing, so a new record must have its Id assigned before GetQBFile can find
        ''' it.
        ''' </summary>
        Private _id As Guid? = Nothing
        Public Property Id() As Guid?
            Get
                Return _id
            End Get
            Set(value As Guid?)
                _id = value
            End Set
        End Property
        ''' <summary>
        ''' The strings in this class start as empty rather than Nothing, so a fresh record or a
        ''' default returned by GetQBFile can be read without Nothing checks.
        ''' </summary>
        Private _qbCompanyname As String = ""
        Public Property QBCompanyname() As String
            Get
                Return _qbCompanyname
            End Get
            Set(value As String)
                _qbCompanyname = value
            End Set
        End Property
        Private _qbPathOrRealm As String = ""
        Public Property QBPathOrRealm() As String
            Get
                Return _qbPathOrRealm
            End Get
            Set(value As String)
                _qbPathOrRealm = value
            End Set
        End Property
        Private _qbVersion As String = ""
        Public Property QBVersion() As String
            Get
                Return _qbVersion
            End Get
            Set(value As String)
                _qbVersion = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to True. Both a newly created record and the default returned by GetQBFile for
        ''' a miss report Active.
        ''' </summary>
        Private _active As Boolean = True
        Public Property Active() As Boolean
            Get
                Return _active
            End Get
            Set(value As Boolean)
                _active = value
            End Set
        End Property

        Private _reportingUser As String = ""
        Public Property ReportingUser() As String
            Get
                Return _reportingUser
            End Get
            Set(value As String)
                _reportingUser = value
            End Set
        End Property
        Private _reportingPassword As String = ""
        Public Property ReportingPassword() As String
            Get
                Return _reportingPassword
            End Get
            Set(value As String)
                _reportingPassword = value
            End Set
        End Property
        Private _authTicket As String = ""
        Public Property AuthTicket() As String
            Get
                Return _authTicket
            End Get
            Set(value As String)
                _authTicket = value
            End Set
        End Property
        Private _refreshToken As String = ""
        Public Property RefreshToken() As String
            Get
                Return _refreshToken
            End Get
            Set(value As String)
                _refreshToken = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Per-entity settings block. It holds string IDs grouped by the existing section comments,
    ''' nullable option flags, last-processed dates for each processing kind and six cross-reference
    ''' lists.
    ''' </summary>
    Public Class MeadowEntity
        ''' <summary>
        ''' Creates all six lists, so a new entity never has Nothing lists. XmlSerializer uses this
        ''' constructor too. The other fields stay at their type defaults: strings Nothing, nullable
        ''' values Nothing, Booleans False and Dates Date.MinValue.
        ''' </summary>
        Public Sub New()
            Me.ProductXref = New List(Of ProductXref)
            PaymentItemXref = New List(Of PaymentXref)
            TaxItemXref = New List(Of MeadowXref)
            Me.VendorXref = New List(Of MeadowXref)
            CashDropXref = New List(Of MeadowXref)
            InvAdjustXref = New List(Of MeadowXref)
        End Sub
        Public Function isEmpty() As Boolean
            ' OrElse makes the second test run only when Id has a value. For example, Id Nothing
            ' gives True, Id Guid.Empty gives True and any other Guid gives False.
            If _id.HasValue = False OrElse _id = Guid.Empty Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Starts as Nothing, which isEmpty reports as an empty entity.
        ''' </summary>
        Private _id As Guid? = Nothing
        Public Property Id() As Guid?
            Get
                Return _id
            End Get
            Set(value As Guid?)
                _id = value
            End Set
        End Property
        Private _entityName As String
        Public Property EntityName() As String
            Get
                Return _entityName
            End Get
            Set(value As String)
                _entityName = value
            End Set
        End Property
        ''' <summary>
        ''' A nullable Boolean has three states. Nothing is distinct from False, so readers of this
        ''' and the other nullable flags must handle the unset case themselves.
        ''' </summary>
        Private _partialEntityData As System.Nullable(Of Boolean)
        Public Property PartialEntityData() As System.Nullable(Of Boolean)
            Get
                Return _partialEntityData
            End Get
            Set(value As System.Nullable(Of Boolean))
                _partialEntityData = value
            End Set
        End Property
        ''' <summary>
        ''' Unlike the xref classes, the strings in MeadowEntity have no initializer and start as
        ''' Nothing.
        ''' </summary>
        Private _meadowAPIClientKey As String
        Public Property MeadowAPIClientKey() As String
            Get
                Return _meadowAPIClientKey
            End Get
            Set(value As String)
                _meadowAPIClientKey = value
            End Set
        End Property
        Private _meadowID As String
        Public Property MeadowID() As String
            Get
                Return _meadowID
            End Get
            Set(value As String)
                _meadowID = value
            End Set
        End Property
        Private _qboRealmID As String
        Public Property QBRealmID() As String
            Get
                Return _qboRealmID
            End Get
            Set(value As String)
                _qboRealmID = value
            End Set
        End Property
        Private _qbClassID As String
        Public Property QBClassID() As String
            Get
                Return _qbClassID
            End Get
            Set(value As String)
                _qbClassID = value
            End Set
        End Property

        Private _qbDepartmentID As String
        Public Property QBDepartmentID() As String
            Get
                Return _qbDepartmentID
            End Get
            Set(value As String)
                _qbDepartmentID = value
            End Set
        End Property

        Private _exciseInCOGS As System.Nullable(Of Boolean)
        Public Property ExciseInCOGS() As System.Nullable(Of Boolean)
            Get
                Return _exciseInCOGS
            End Get
            Set(value As System.Nullable(Of Boolean))
                _exciseInCOGS = value
            End Set
        End Property

        'Receipt Accounts
        Private _qbReceiptCustomerItemID As String
        ''' <summary>
        ''' Like the other ID properties below, this is a plain string with no format check in this
        ''' class.
        ''' </summary>
        Public Property QBReceiptCustomerItemID() As String
            Get
                Return _qbReceiptCustomerItemID
            End Get
            Set(value As String)
                _qbReceiptCustomerItemID = value
            End Set
        End Property
        Private _qbDepositToAccountID As String
        Public Property QBDepositToAccountID() As String
            Get
                Return _qbDepositToAccountID
            End Get
            Set(value As String)
                _qbDepositToAccountID = value
            End Set
        End Property
        Private _qbSubtotalItemID As String
        Public Property QBSubtotalItemID() As String
            Get
                Return _qbSubtotalItemID
            End Get
            Set(value As String)
                _qbSubtotalItemID = value
            End Set
        End Property
        Private _qbCashPaymentItemID As String
        Public Property QBCashPaymentItemID() As String
            Get
                Return _qbCashPaymentItemID
            End Get
            Set(value As String)
                _qbCashPaymentItemID = value
            End Set
        End Property
        Private _qbDebitPaymentItemID As String
        Public Property QBDebitPaymentItemID() As String
            Get
                Return _qbDebitPaymentItemID
            End Get
            Set(value As String)
                _qbDebitPaymentItemID = value
            End Set
        End Property
        ''' <summary>
        ''' System.String is the same type as String, so these properties serialize exactly like the
        ''' String ones around them.
        ''' </summary>
        Private _qbCashlessATMItemID As System.String
        Public Property QBCashlessATMItemID() As System.String
            Get
                Return _qbCashlessATMItemID
            End Get
            Set(value As System.String)
                _qbCashlessATMItemID = value
            End Set
        End Property
        Private _qbFeesItemID As System.String
        Public Property QBFeesItemID() As System.String
            Get
                Return _qbFeesItemID
            End Get
            Set(value As System.String)
                _qbFeesItemID = value
            End Set
        End Property
        Private _qbLoyaltyItemID As System.String
        Public Property QBLoyaltyItemID() As System.String
            Get
                Return _qbLoyaltyItemID
            End Get
            Set(value As System.String)
                _qbLoyaltyItemID = value
            End Set
        End Property
        Private _qbCreditItemID As System.String
        Public Property QBCreditItemID() As System.String
            Get
                Return _qbCreditItemID
            End Get
            Set(value As System.String)
                _qbCreditItemID = value
            End Set
        End Property
        Private _qbAdjustmentItemID As System.String
        Public Property QBAdjustmentItemID() As System.String
            Get
                Return _qbAdjustmentItemID
            End Get
            Set(value As System.String)
                _qbAdjustmentItemID = value
            End Set
        End Property
        Private _qbCashOffsetItemID As String
        Public Property QBCashOffsetItemID() As String
            Get
                Return _qbCashOffsetItemID
            End Get
            Set(value As String)
                _qbCashOffsetItemID = value
            End Set
        End Property
        Private _qbDebitOffsetItemID As String
        Public Property QBDebitOffsetItemID() As String
            Get
                Return _qbDebitOffsetItemID
            End Get
            Set(value As String)
                _qbDebitOffsetItemID = value
            End Set
        End Property

        'Tax Accounts
        Private _taxItemXref As List(Of MeadowXref)
        ''' <summary>
        ''' Created empty by the constructor. It can become Nothing only if Nothing is assigned to
        ''' it.
        ''' </summary>
        Public Property TaxItemXref() As List(Of MeadowXref)
            Get
                Return _taxItemXref
            End Get
            Set(value As List(Of MeadowXref))
                _taxItemXref = value
            End Set
        End Property
        ''' <summary>
        ''' The two excise tax item IDs are independent strings, and nothing here chooses between
        ''' them.
        ''' </summary>
        Private _qbExciseALTaxItemID As String
        Public Property QBExciseALTaxItemID() As String
            Get
                Return _qbExciseALTaxItemID
            End Get
            Set(value As String)
                _qbExciseALTaxItemID = value
            End Set
        End Property
        Private _qbExciseNotALTaxItemID As String
        Public Property QBExciseNotALTaxItemID() As String
            Get
                Return _qbExciseNotALTaxItemID
            End Get
            Set(value As String)
                _qbExciseNotALTaxItemID = value
            End Set
        End Property
        Private _qbSalesTaxItemID As String
        Public Property QBSalesTaxItemID() As String
            Get
                Return _qbSalesTaxItemID
            End Get
            Set(value As String)
                _qbSalesTaxItemID = value
            End Set
        End Property
        Private _qbCustomTaxItemID As String
        Public Property QBCustomTaxItemID() As String
            Get
                Return _qbCustomTaxItemID
            End Get
            Set(value As String)
                _qbCustomTaxItemID = value
            End Set
        End Property
        Private _qbDynamicTaxItemID As String
        Public Property QBDynamicTaxItemID() As String
            Get
                Return _qbDynamicTaxItemID
            End Get
            Set(value As String)
                _qbDynamicTaxItemID = value
            End Set
        End Property
        Private _qbTotalSalesOffsetItemID As String
        Public Property QBTotalSalesOffsetItemID() As String
            Get
                Return _qbTotalSalesOffsetItemID
            End Get
            Set(value As String)
                _qbTotalSalesOffsetItemID = value
            End Set
        End Property

        'Discount and Return
        Private _showDiscount As Nullable(Of Boolean)
        ''' <summary>
        ''' ShowDiscount and ShowReturn are nullable. Nothing, False and True are three separate
        ''' values.
        ''' </summary>
        Public Property ShowDiscount() As System.Nullable(Of Boolean)
            Get
                Return _showDiscount
            End Get
            Set(value As System.Nullable(Of Boolean))
                _showDiscount = value
            End Set
        End Property
        Private _qbDiscountItemID As String
        Public Property QBDiscountItemID() As String
            Get
                Return _qbDiscountItemID
            End Get
            Set(value As String)
                _qbDiscountItemID = value
            End Set
        End Property
        Private _showReturn As Nullable(Of Boolean)
        Public Property ShowReturn() As System.Nullable(Of Boolean)
            Get
                Return _showReturn
            End Get
            Set(value As System.Nullable(Of Boolean))
                _showReturn = value
            End Set
        End Property

        'Adult Medical Settings
        Private _breakoutAdultMedical As Nullable(Of Boolean)
        Public Property BreakoutAdultMedical() As System.Nullable(Of Boolean)
            Get
                Return _breakoutAdultMedical
            End Get
            Set(value As System.Nullable(Of Boolean))
                _breakoutAdultMedical = value
            End Set
        End Property
        ''' <summary>
        ''' A free-form string. No allowed values are checked in this class.
        ''' </summary>
        Private _groupAdultMedicalBy As String
        Public Property GroupAdultMedicalBy() As String
            Get
                Return _groupAdultMedicalBy
            End Get
            Set(value As String)
                _groupAdultMedicalBy = value
            End Set
        End Property
        ''' <summary>
        ''' Nullable like the other option flags, so Nothing means not set.
        ''' </summary>
        Private _detailSalesCOGS As System.Nullable(Of Boolean)
        Public Property DetailSalesCOGS() As System.Nullable(Of Boolean)
            Get
                Return _detailSalesCOGS
            End Get
            Set(value As System.Nullable(Of Boolean))
                _detailSalesCOGS = value
            End Set
        End Property
        Private _qbReturnItemID As String
        Public Property QBReturnItemID() As String
            Get
                Return _qbReturnItemID
            End Get
            Set(value As String)
                _qbReturnItemID = value
            End Set
        End Property

        'Receipts
        Private _receiptLastProcessed As Date
        ''' <summary>
        ''' A Date is not nullable, so an unset value reads as Date.MinValue and cannot be told
        ''' apart from a stored Date.MinValue. The same holds for the other LastProcessed dates.
        ''' </summary>
        Public Property ReceiptLastProcessed() As Date
            Get
                Return _receiptLastProcessed
            End Get
            Set(value As Date)
                _receiptLastProcessed = value
            End Set
        End Property

        'Bill Information
        Private _qbBillAPAccountID As String
        Public Property QBBillAPAccountID() As String
            Get
                Return _qbBillAPAccountID
            End Get
            Set(value As String)
                _qbBillAPAccountID = value
            End Set
        End Property
        Private _qbBillExciseCOGSAccountID As String
        Public Property QBBillExciseCOGSAccountID() As String
            Get
                Return _qbBillExciseCOGSAccountID
            End Get
            Set(value As String)
                _qbBillExciseCOGSAccountID = value
            End Set
        End Property
        Private _qbBillShipHandleItemID As String
        ''' <summary>
        ''' The property name differs from its backing field's name. The XML element follows the
        ''' property name, QBBillShipHandleAccountID.
        ''' </summary>
        Public Property QBBillShipHandleAccountID() As String
            Get
                Return _qbBillShipHandleItemID
            End Get
            Set(value As String)
                _qbBillShipHandleItemID = value
            End Set
        End Property
        Private _qbBillOverrideAccountID As String
        Public Property QBBillOverrideAccountID() As String
            Get
                Return _qbBillOverrideAccountID
            End Get
            Set(value As String)
                _qbBillOverrideAccountID = value
            End Set
        End Property
        ''' <summary>
        ''' Nullable flag whose Nothing state is kept separate from False, like BillUseVendorMap
        ''' below.
        ''' </summary>
        Private _billMeadowIDRefNum As System.Nullable(Of Boolean)
        Public Property BillMeadowIDRefNum() As System.Nullable(Of Boolean)
            Get
                Return _billMeadowIDRefNum
            End Get
            Set(value As System.Nullable(Of Boolean))
                _billMeadowIDRefNum = value
            End Set
        End Property
        Private _billUseVendorMap As System.Nullable(Of Boolean)
        Public Property BillUseVendorMap() As System.Nullable(Of Boolean)
            Get
                Return _billUseVendorMap
            End Get
            Set(value As System.Nullable(Of Boolean))
                _billUseVendorMap = value
            End Set
        End Property

        'Bill Details
        Private _vendorXref As List(Of MeadowXref)
        ''' <summary>
        ''' The elements are MeadowXref rows, not the VendorXref class defined further down.
        ''' </summary>
        Public Property VendorXref() As List(Of MeadowXref)
            Get
                Return _vendorXref
            End Get
            Set(value As List(Of MeadowXref))
                _vendorXref = value
            End Set
        End Property
        Private _billLastProcessed As Date
        Public Property BillLastProcessed() As Date
            Get
                Return _billLastProcessed
            End Get
            Set(value As Date)
                _billLastProcessed = value
            End Set
        End Property
        Private _billCreditLastProcessed As Date
        Public Property BillCreditLastProcessed() As Date
            Get
                Return _billCreditLastProcessed
            End Get
            Set(value As Date)
                _billCreditLastProcessed = value
            End Set
        End Property
        ''' <summary>
        ''' Another unvalidated ID string that starts as Nothing.
        ''' </summary>
        Private _qbDropClearingAccountID As String
        Public Property QBDropClearingAccountID() As String
            Get
                Return _qbDropClearingAccountID
            End Get
            Set(value As String)
                _qbDropClearingAccountID = value
            End Set
        End Property
        Private _productXref As List(Of ProductXref)
        ''' <summary>
        ''' Created by the constructor. Each row maps one MeadowValue to several item and account
        ''' list IDs.
        ''' </summary>
        Public Property ProductXref() As List(Of ProductXref)
            Get
                Return _productXref
            End Get
            Set(value As List(Of ProductXref))
                _productXref = value
            End Set
        End Property
        Private _paymentItemXref As List(Of PaymentXref)
        Public Property PaymentItemXref() As List(Of PaymentXref)
            Get
                Return _paymentItemXref
            End Get
            Set(value As List(Of PaymentXref))
                _paymentItemXref = value
            End Set
        End Property
        Private _debitRoundUp As System.Nullable(Of Boolean)
        ''' <summary>
        ''' DebitRoundUp and DebitRoundUpInterval are stored separately. This class does not link or
        ''' validate them against each other.
        ''' </summary>
        Public Property DebitRoundUp() As System.Nullable(Of Boolean)
            Get
                Return _debitRoundUp
            End Get
            Set(value As System.Nullable(Of Boolean))
                _debitRoundUp = value
            End Set
        End Property
        ''' <summary>
        ''' A nullable Integer with no range check. Nothing is distinct from 0.
        ''' </summary>
        Private _debitRoundUpInterval As System.Nullable(Of Integer)
        Public Property DebitRoundUpInterval() As System.Nullable(Of Integer)
            Get
                Return _debitRoundUpInterval
            End Get
            Set(value As System.Nullable(Of Integer))
                _debitRoundUpInterval = value
            End Set
        End Property

        'Cash Drop
        Private _cashDropXref As List(Of MeadowXref)
        ''' <summary>
        ''' Created by the constructor, and filled with MeadowXref rows like TaxItemXref and
        ''' InvAdjustXref.
        ''' </summary>
        Public Property CashDropXref() As List(Of MeadowXref)
            Get
                Return _cashDropXref
            End Get
            Set(value As List(Of MeadowXref))
                _cashDropXref = value
            End Set
        End Property
        Private _dropLastProcessed As Date
        Public Property DropLastProcessed() As Date
            Get
                Return _dropLastProcessed
            End Get
            Set(value As Date)
                _dropLastProcessed = value
            End Set
        End Property
        Private _allowAutomatedProcess As Boolean
        ''' <summary>
        ''' A plain Boolean that defaults to False, unlike the nullable option flags, so it always
        ''' has a definite value.
        ''' </summary>
        Public Property AllowAutomatedProcess() As Boolean
            Get
                Return _allowAutomatedProcess
            End Get
            Set(value As Boolean)
                _allowAutomatedProcess = value
            End Set
        End Property
        'Inventory Adjustment
        Private _qbInvAdjustInvAssetAccountID As String
        ''' <summary>
        ''' Starts as Nothing like the other account IDs in this entity.
        ''' </summary>
        Public Property QBInvAdjustInvAssetAccountID() As String
            Get
                Return _qbInvAdjustInvAssetAccountID
            End Get
            Set(value As String)
                _qbInvAdjustInvAssetAccountID = value
            End Set
        End Property
        Private _qbInvAdjustCOGSAccountID As String
        Public Property QBInvAdjustCOGSAccountID() As String
            Get
                Return _qbInvAdjustCOGSAccountID
            End Get
            Set(value As String)
                _qbInvAdjustCOGSAccountID = value
            End Set
        End Property
        Private _invAdjustLastProcessed As Date
        Public Property InvAdjustLastProcessed() As Date
            Get
                Return _invAdjustLastProcessed
            End Get
            Set(value As Date)
                _invAdjustLastProcessed = value
            End Set
        End Property
        Private _invAdjustXref As List(Of MeadowXref)
        ''' <summary>
        ''' The sixth list created by the constructor.
        ''' </summary>
        Public Property InvAdjustXref() As List(Of MeadowXref)
            Get
                Return _invAdjustXref
            End Get
            Set(value As List(Of MeadowXref))
                _invAdjustXref = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' One cross-reference row tying a MeadowValue to several list IDs. All fields start as empty
    ''' strings.
    ''' </summary>
    Public Class ProductXref
        ''' <summary>
        ''' An empty parameterless constructor kept for XmlSerializer. The field initializers do the
        ''' actual setup.
        ''' </summary>
        Public Sub New()

        End Sub
        Private _meadowValue As String = ""
        Public Property MeadowValue() As String
            Get
                Return _meadowValue
            End Get
            Set(value As String)
                _meadowValue = value
            End Set
        End Property
        Private _qbItemListID As String = ""
        Public Property QBItemListID() As String
            Get
                Return _qbItemListID
            End Get
            Set(value As String)
                _qbItemListID = value
            End Set
        End Property
        Private _qbInventoryAssetListID As String = ""
        Public Property QBInventoryAssetListID() As String
            Get
                Return _qbInventoryAssetListID
            End Get
            Set(value As String)
                _qbInventoryAssetListID = value
            End Set
        End Property
        Private _qbCostOfGoodsSoldListID As String = ""
        Public Property QBCostOfGoodsSoldListID() As String
            Get
                Return _qbCostOfGoodsSoldListID
            End Get
            Set(value As String)
                _qbCostOfGoodsSoldListID = value
            End Set
        End Property
        Private _qbCOGSAdultListID As String = ""
        Public Property QBCOGSAdultListID() As String
            Get
                Return _qbCOGSAdultListID
            End Get
            Set(value As String)
                _qbCOGSAdultListID = value
            End Set
        End Property
        Private _qbCOGSMedicalListID As String = ""
        Public Property QBCOGSMedicalListID() As String
            Get
                Return _qbCOGSMedicalListID
            End Get
            Set(value As String)
                _qbCOGSMedicalListID = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' One payment mapping row holding list IDs, a Medical flag and three nullable Decimal amounts.
    ''' </summary>
    Public Class PaymentXref
        Public Sub New()

        End Sub
        Private _meadowValue As String = ""
        Public Property MeadowValue() As String
            Get
                Return _meadowValue
            End Get
            Set(value As String)
                _meadowValue = value
            End Set
        End Property
        Private _qbPaymentMethodListID As String = ""
        Public Property QBPaymentMethodListID() As String
            Get
                Return _qbPaymentMethodListID
            End Get
            Set(value As String)
                _qbPaymentMethodListID = value
            End Set
        End Property
        Private _qbDepositAccountListID As String = ""
        Public Property QBDepositAccountListID() As String
            Get
                Return _qbDepositAccountListID
            End Get
            Set(value As String)
                _qbDepositAccountListID = value
            End Set
        End Property
        Private _qbCMPaymentItemListID As String = ""
        Public Property QBCMPaymentItemListID() As String
            Get
                Return _qbCMPaymentItemListID
            End Get
            Set(value As String)
                _qbCMPaymentItemListID = value
            End Set
        End Property
        Private _qbCMPaymentOffsetListID As String = ""
        Public Property QBCMPaymentOffsetListID() As String
            Get
                Return _qbCMPaymentOffsetListID
            End Get
            Set(value As String)
                _qbCMPaymentOffsetListID = value
            End Set
        End Property
        ''' <summary>
        ''' "_amount? As Decimal = 0" declares a nullable Decimal that starts at 0, not Nothing. A
        ''' new row's Amount therefore reads 0 until Nothing is assigned explicitly.
        ''' </summary>
        Private _amount? As Decimal = 0
        Public Property Amount() As Decimal?
            Get
                Return _amount
            End Get
            Set(value As Decimal?)
                _amount = value
            End Set
        End Property
        ''' <summary>
        ''' A plain Boolean that defaults to False.
        ''' </summary>
        Private _medical As Boolean = False
        Public Property Medical() As Boolean
            Get
                Return _medical
            End Get
            Set(value As Boolean)
                _medical = value
            End Set
        End Property

        ''' <summary>
        ''' Like Amount, this starts at 0 rather than Nothing, as does DebitRoundUpAmount below.
        ''' </summary>
        Private _feeAmount As Decimal? = 0
        Public Property FeeAmount() As Decimal?
            Get
                Return _feeAmount
            End Get
            Set(value As Decimal?)
                _feeAmount = value
            End Set
        End Property
        Private _debitRoundUpAmount As Decimal? = 0
        Public Property DebitRoundUpAmount() As Decimal?
            Get
                Return _debitRoundUpAmount
            End Get
            Set(value As Decimal?)
                _debitRoundUpAmount = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' A general-purpose row type used by MeadowEntity for the tax, vendor, cash drop and inventory
    ''' adjustment lists. It pairs a MeadowValue with one QBListID plus ColIdx and Amount.
    ''' </summary>
    Public Class MeadowXref
        Public Sub New()
        End Sub
        Private _meadowValue As String = ""
        Public Property MeadowValue() As String
            Get
                Return _meadowValue
            End Get
            Set(value As String)
                _meadowValue = value
            End Set
        End Property
        Private _qbListID As String = ""
        Public Property QBListID() As String
            Get
                Return _qbListID
            End Get
            Set(value As String)
                _qbListID = value
            End Set
        End Property
        ''' <summary>
        ''' Starts at -1 rather than Nothing, so ColIdx has a value on a new row. Nothing is only
        ''' present if it is assigned.
        ''' </summary>
        Private _colIdx As Integer? = -1
        Public Property ColIdx() As Integer?
            Get
                Return _colIdx
            End Get
            Set(value As Integer?)
                _colIdx = value
            End Set
        End Property
        ''' <summary>
        ''' Nullable Decimal that starts at 0, the same as PaymentXref.Amount.
        ''' </summary>
        Private _amount? As Decimal = 0
        Public Property Amount() As Decimal?
            Get
                Return _amount
            End Get
            Set(value As Decimal?)
                _amount = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' A separate mapping shape holding a MeadowValue, a QBName and a QBVendorListID, with all
    ''' strings starting empty.
    ''' </summary>
    Public Class VendorXref
        Public Sub New()
        End Sub
        Private _meadowValue As String = ""
        Public Property MeadowValue() As String
            Get
                Return _meadowValue
            End Get
            Set(value As String)
                _meadowValue = value
            End Set
        End Property
        Private _qbName As String = ""
        Public Property QBName() As String
            Get
                Return _qbName
            End Get
            Set(value As String)
                _qbName = value
            End Set
        End Property
        Private _qbVendorListID As String = ""
        Public Property QBVendorListID() As String
            Get
                Return _qbVendorListID
            End Get
            Set(value As String)
                _qbVendorListID = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' A value/display string pair. Both strings start as Nothing, since neither field has an
    ''' initializer.
    ''' </summary>
    Public Class ComboBoxItem
        Private _valueMember As String
        Public Property ValueMember() As String
            Get
                Return _valueMember
            End Get
            Set(value As String)
                _valueMember = value
            End Set
        End Property
        Private _displayMember As String
        Public Property DisplayMember() As String
            Get
                Return _displayMember
            End Get
            Set(value As String)
                _displayMember = value
            End Set
        End Property
    End Class
End Class
