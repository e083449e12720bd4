' Stand-in for the server's type library (Mellaria.SAF.SAFTypeLibNET), which cannot be had here.
' It holds only the interfaces and enum members that the plug-ins and the host stand-in use.
Namespace Mellaria.SAF.SAFTypeLibNET

    Public Enum SAFDataType
        SAFBoolean = 1
        SAFInt = 2
        SAFInteger = 3
        SAFLong = 4
        SAFFloat = 5
        SAFDouble = 6
        SAFCurrency = 7
        SAFCy = SAFCurrency
        SAFDate = 8
        SAFText = 9
        SAFString = SAFText
        SAFLongText = 10
        SAFMemo = SAFLongText
        SAFGUID = 11
        SAFObject = 12
    End Enum

    Public Enum ISAFFieldAttributeEnum
        SAFVariableLength = 1
        SAFIsFixedLen = 2
        SAFNullable = 4
        SAFIsReadOnly = 8
        SAFReadonly = 16
        SAFKey = 32
        SAFNoInsert = 64
        SAFIsUpdateable = 128
        SAFIsFromCurrency = 256
        SAFHasDefaultValue = 512
    End Enum

    Public Enum ISAFObjectAttributeEnum
        SAFErrorDescription = 1
        SAFIsInsert
        SAFEditMode
        SAFMainTableName
        SAFSQLLayer
        SAFVariant
        SAFParamsInfo
        SAFObjectsRelation
        SAFReadOnlyObject
        SAFIsDocument
        SAFDefaultIndexFields
        SAFClusteredQueryParams
        SAFDistrEquivLinks
        SAFEOF
        SAFFieldCount
        SAFUpdateable
        SAFNextRecord
        SAFPreviousRecord
        SAFOption
        SAFPropertyBag
        SAFPropertyBagRef
    End Enum

    Public Enum ISAFConnectAttributeEnum
        SAFCallBack = 1
    End Enum

    Public Enum IndexTypeEnum
        SAFIndexed = 1
        SAFIndexedUnique = 2
        SAFClusteredIndex = 3
        SAFNonClusteredIndex = 4
    End Enum

    Public Enum LinkAttributeEnum
        SAFDistEquiLink = 1
        SAFPartialLink = 2
        SAFLeftDistLink = 4096
    End Enum

    Public Enum SAFRecordSetType
        SAFRecordSet = 0
        SAFLightReadOnly = 1
        SAFSearchCollection = 2
    End Enum

    Public Enum SAFFindDirectionEnum
        SAFFindForward = 0
        SAFFindBackward = 1
    End Enum

    Public Enum SAFLanguageEnum
        SAFDefaultLanguage = 0
        SAFOne = 1
        SAFTwo = 2
        SAFUserLanguage = 3
    End Enum

    ''' <summary>4 asks Yes/No; 260 is the same question with No as the default button.</summary>
    Public Enum SAFMsgBoxStyle
        SAFQuestionYesNo = 4
    End Enum

    Public Enum SAFMsgBoxResult
        SAFResultOK = 1
        SAFResultYes = 6
        SAFResultNo = 7
    End Enum

    Public Enum SQLExecuteEnum
        SQLForeignKey = 0
        SQLForeignKyNoCheck = 1
    End Enum

    Public Enum enuSAFNotifies
        enuSAFStartProcess = 0
        enuSAFProcess = 1
        enuSAFEndProcess = 2
    End Enum

    Public Interface ISAFProperty
        Property Name As String
        Property Value As Object
    End Interface

    Public Interface ISAFField
        Property Name As String
        Property FType As SAFDataType
        Property Size As Integer
        Property Attributes(ByVal index As ISAFFieldAttributeEnum) As Boolean
        Property DefaultValue As Object
        Property IndexType As IndexTypeEnum
        Property LinkObject As String
        Property LinkAttributes As LinkAttributeEnum
        Property LinkQuery As String
        ReadOnly Property LinkProperty As ISAFProperty
    End Interface

    Public Interface ISAFFields
        Sub Clear()
        Function newField() As ISAFField
        Sub Add(ByVal field As ISAFField)
    End Interface

    Public Interface ISAFCallback
        Function MsgBox(ByVal userID As Integer, ByVal text As String, Optional ByVal style As SAFMsgBoxStyle = 0, Optional ByVal title As String = "") As SAFMsgBoxResult
        Sub Notify(ByVal id As Integer, ByVal kind As enuSAFNotifies, Optional ByVal text As String = "", Optional ByVal value As Integer = 0)
    End Interface

    ''' <summary>The server, as ISAFConnect.Parent returns it. Every caller leaves reserved1 and reserved2 empty.</summary>
    Public Interface ISAFServer
        Function InitObject(ByVal source As String, Optional ByVal reserved1 As String = "", Optional ByVal filter As String = "", Optional ByVal reserved2 As String = "", Optional ByVal type As SAFRecordSetType = SAFRecordSetType.SAFRecordSet) As ISAFObject
        Function NewObject(ByVal name As String) As ISAFObject
        Function Translate(ByVal key As String, Optional ByVal language As SAFLanguageEnum = SAFLanguageEnum.SAFUserLanguage, Optional ByVal fallback As SAFLanguageEnum = SAFLanguageEnum.SAFDefaultLanguage) As String
        Function newISAFParams() As ISAFParams
    End Interface

    Public Interface ISAFConnect
        ReadOnly Property Parent As ISAFServer
        ReadOnly Property UserID As Integer
        Property Attributes(ByVal index As ISAFConnectAttributeEnum) As Object
        Function ExecuteSQL(ByVal sql As String, Optional ByVal mode As SQLExecuteEnum = SQLExecuteEnum.SQLForeignKey) As Object
        Function GetUserOption(ByVal userID As Integer, ByVal section As String, ByVal name As String, Optional ByVal defaultValue As Object = Nothing) As Object
        Function GetOption(ByVal userID As Integer, ByVal section As String, ByVal name As String, Optional ByVal defaultValue As Object = Nothing) As Object
        Function Execute(ByVal name As String, ByRef params As ISAFParams) As Object
        Function GetISAFObjectImpl() As ISAFObject
    End Interface

    Public Interface ISAFObject
        ReadOnly Property IsValid As Boolean
        ReadOnly Property SAFType As String
        Function Update() As Boolean
        Function Delete() As Boolean
        Function Init() As Boolean
        Function AddNew() As Boolean
        Function CancelUpdate() As Boolean
        Function Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object
        Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean
        Function FirstRec() As Boolean
        Function LastRec() As Boolean
        Function PrevRec() As Boolean
        Function NextRec() As Boolean
        ReadOnly Property Count As Integer
        Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean
        Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindForward) As Boolean
        Function ChangeStructure(ByVal newFields As ISAFFields) As Boolean
        ReadOnly Property LinkProperty As ISAFProperty
        Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object
        ReadOnly Property Fields As ISAFFields
        Property Field(ByVal pIndex As String) As Object
        Property Order As String
        Property Filter As String
        Property Query As String
        ReadOnly Property BOF As Boolean
        ReadOnly Property EOF As Boolean
        Property Bookmark As Object
        Property Attributes(ByVal index As ISAFObjectAttributeEnum) As Object
        Property Tag As Object
        Property SAFConnect As ISAFConnect
        Property Parent As ISAFObject
    End Interface

End Namespace
