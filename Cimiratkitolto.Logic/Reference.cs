[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://xmlns.posta.hu/Common")]
[System.Xml.Serialization.XmlIncludeAttribute(typeof(ResponseHeaderType))]
public class RequestHeaderType
{
    
    private string messageIdField;
    
    private string messageFlowIdField;
    
    private string oSBCorrelationIdField;
    
    private string callerSystemField;
    
    private string callerUserField;
    
    private string callerNodeField;
    
    private long timeoutField;
    
    private long requestRecordCountField;
    
    private bool requestRecordCountFieldSpecified;
    
    private string requestResponseIdField;
    
    private string replyToURLField;

    private EventType eventField;

    [System.Xml.Serialization.XmlElementAttribute(Order=0)]
    public string MessageId
    {
        get
        {
            return this.messageIdField;
        }
        set
        {
            this.messageIdField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=1)]
    public string MessageFlowId
    {
        get
        {
            return this.messageFlowIdField;
        }
        set
        {
            this.messageFlowIdField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=2)]
    public string OSBCorrelationId
    {
        get
        {
            return this.oSBCorrelationIdField;
        }
        set
        {
            this.oSBCorrelationIdField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=3)]
    public string CallerSystem
    {
        get
        {
            return this.callerSystemField;
        }
        set
        {
            this.callerSystemField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=4)]
    public string CallerUser
    {
        get
        {
            return this.callerUserField;
        }
        set
        {
            this.callerUserField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=5)]
    public string CallerNode
    {
        get
        {
            return this.callerNodeField;
        }
        set
        {
            this.callerNodeField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=6)]
    public long Timeout
    {
        get
        {
            return this.timeoutField;
        }
        set
        {
            this.timeoutField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=7)]
    public long RequestRecordCount
    {
        get
        {
            return this.requestRecordCountField;
        }
        set
        {
            this.requestRecordCountField = value;
        }
    }
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool RequestRecordCountSpecified
    {
        get
        {
            return this.requestRecordCountFieldSpecified;
        }
        set
        {
            this.requestRecordCountFieldSpecified = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=8)]
    public string RequestResponseId
    {
        get
        {
            return this.requestResponseIdField;
        }
        set
        {
            this.requestResponseIdField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=9)]
    public string ReplyToURL
    {
        get
        {
            return this.replyToURLField;
        }
        set
        {
            this.replyToURLField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=10)]
    public EventType Event
    {
        get
        {
            return this.eventField;
        }
        set
        {
            this.eventField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://xmlns.posta.hu/Common")]
public class EventType
{
    
    private string typeField;
    
    private string uooIdField;
    
    [System.Xml.Serialization.XmlElementAttribute(Order=0)]
    public string Type
    {
        get
        {
            return this.typeField;
        }
        set
        {
            this.typeField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=1)]
    public string UooId
    {
        get
        {
            return this.uooIdField;
        }
        set
        {
            this.uooIdField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.datacontract.org/2004/07/CIKOnlineUpdater")]
public class UpdaterGenericResponse
{
    
    private string aktivaciosKodField;
    
    private string aktualisVerzioField;
    
    private string desktopIdField;
    
    private string genericRequestIdField;
    
    private string genericRequestParamField;
    
    private int genericRequestTypeField;
    
    private bool genericRequestTypeFieldSpecified;
    
    private string genericResponseDataField;
    
    private string genericResponseIdField;
    
    private string genericResponseParamField;
    
    private string genericResponseSecurityTagField;
    
    private string genericResponseSyncTagField;
    
    private int genericResponseTypeField;
    
    private bool genericResponseTypeFieldSpecified;
    
    private string sAPVevoKodField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public string AktivaciosKod
    {
        get
        {
            return this.aktivaciosKodField;
        }
        set
        {
            this.aktivaciosKodField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=1)]
    public string AktualisVerzio
    {
        get
        {
            return this.aktualisVerzioField;
        }
        set
        {
            this.aktualisVerzioField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=2)]
    public string DesktopId
    {
        get
        {
            return this.desktopIdField;
        }
        set
        {
            this.desktopIdField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=3)]
    public string GenericRequestId
    {
        get
        {
            return this.genericRequestIdField;
        }
        set
        {
            this.genericRequestIdField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=4)]
    public string GenericRequestParam
    {
        get
        {
            return this.genericRequestParamField;
        }
        set
        {
            this.genericRequestParamField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=5)]
    public int GenericRequestType
    {
        get
        {
            return this.genericRequestTypeField;
        }
        set
        {
            this.genericRequestTypeField = value;
        }
    }
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool GenericRequestTypeSpecified
    {
        get
        {
            return this.genericRequestTypeFieldSpecified;
        }
        set
        {
            this.genericRequestTypeFieldSpecified = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=6)]
    public string GenericResponseData
    {
        get
        {
            return this.genericResponseDataField;
        }
        set
        {
            this.genericResponseDataField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=7)]
    public string GenericResponseId
    {
        get
        {
            return this.genericResponseIdField;
        }
        set
        {
            this.genericResponseIdField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=8)]
    public string GenericResponseParam
    {
        get
        {
            return this.genericResponseParamField;
        }
        set
        {
            this.genericResponseParamField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=9)]
    public string GenericResponseSecurityTag
    {
        get
        {
            return this.genericResponseSecurityTagField;
        }
        set
        {
            this.genericResponseSecurityTagField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=10)]
    public string GenericResponseSyncTag
    {
        get
        {
            return this.genericResponseSyncTagField;
        }
        set
        {
            this.genericResponseSyncTagField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=11)]
    public int GenericResponseType
    {
        get
        {
            return this.genericResponseTypeField;
        }
        set
        {
            this.genericResponseTypeField = value;
        }
    }
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool GenericResponseTypeSpecified
    {
        get
        {
            return this.genericResponseTypeFieldSpecified;
        }
        set
        {
            this.genericResponseTypeFieldSpecified = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=12)]
    public string SAPVevoKod
    {
        get
        {
            return this.sAPVevoKodField;
        }
        set
        {
            this.sAPVevoKodField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.datacontract.org/2004/07/CIKOnlineUpdater")]
public class UpdaterGenericRequest
{
    
    private string aktivaciosKodField;
    
    private string aktualisVerzioField;
    
    private string desktopIdField;
    
    private string genericRequestDataField;
    
    private string genericRequestIdField;
    
    private string genericRequestParamField;
    
    private string genericRequestSecurityTagField;
    
    private string genericRequestSyncTagField;
    
    private int genericRequestTypeField;
    
    private bool genericRequestTypeFieldSpecified;
    
    private string sAPVevoKodField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public string AktivaciosKod
    {
        get
        {
            return this.aktivaciosKodField;
        }
        set
        {
            this.aktivaciosKodField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=1)]
    public string AktualisVerzio
    {
        get
        {
            return this.aktualisVerzioField;
        }
        set
        {
            this.aktualisVerzioField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=2)]
    public string DesktopId
    {
        get
        {
            return this.desktopIdField;
        }
        set
        {
            this.desktopIdField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=3)]
    public string GenericRequestData
    {
        get
        {
            return this.genericRequestDataField;
        }
        set
        {
            this.genericRequestDataField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=4)]
    public string GenericRequestId
    {
        get
        {
            return this.genericRequestIdField;
        }
        set
        {
            this.genericRequestIdField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=5)]
    public string GenericRequestParam
    {
        get
        {
            return this.genericRequestParamField;
        }
        set
        {
            this.genericRequestParamField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=6)]
    public string GenericRequestSecurityTag
    {
        get
        {
            return this.genericRequestSecurityTagField;
        }
        set
        {
            this.genericRequestSecurityTagField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=7)]
    public string GenericRequestSyncTag
    {
        get
        {
            return this.genericRequestSyncTagField;
        }
        set
        {
            this.genericRequestSyncTagField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=8)]
    public int GenericRequestType
    {
        get
        {
            return this.genericRequestTypeField;
        }
        set
        {
            this.genericRequestTypeField = value;
        }
    }
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool GenericRequestTypeSpecified
    {
        get
        {
            return this.genericRequestTypeFieldSpecified;
        }
        set
        {
            this.genericRequestTypeFieldSpecified = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=9)]
    public string SAPVevoKod
    {
        get
        {
            return this.sAPVevoKodField;
        }
        set
        {
            this.sAPVevoKodField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.datacontract.org/2004/07/CIKOnlineUpdater")]
public class UpdateRequestResponse
{
    
    private ResponseTypeEnum responseTypeField;
    
    private bool responseTypeFieldSpecified;
    
    private string taskIdField;
    
    private int taskStateField;
    
    private bool taskStateFieldSpecified;
    
    private string uRLField;

    [System.Xml.Serialization.XmlElementAttribute(Order=0)]
    public ResponseTypeEnum ResponseType
    {
        get
        {
            return this.responseTypeField;
        }
        set
        {
            this.responseTypeField = value;
        }
    }
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool ResponseTypeSpecified
    {
        get
        {
            return this.responseTypeFieldSpecified;
        }
        set
        {
            this.responseTypeFieldSpecified = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=1)]
    public string TaskId
    {
        get
        {
            return this.taskIdField;
        }
        set
        {
            this.taskIdField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=2)]
    public int TaskState
    {
        get
        {
            return this.taskStateField;
        }
        set
        {
            this.taskStateField = value;
        }
    }
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool TaskStateSpecified
    {
        get
        {
            return this.taskStateFieldSpecified;
        }
        set
        {
            this.taskStateFieldSpecified = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=3)]
    public string URL
    {
        get
        {
            return this.uRLField;
        }
        set
        {
            this.uRLField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.datacontract.org/2004/07/CIKOnlineUpdater")]
[System.Xml.Serialization.XmlIncludeAttribute(typeof(UpdateRequestGlobalTorzs))]
[System.Xml.Serialization.XmlIncludeAttribute(typeof(UpdateRequestTorzs))]
public class UpdateRequestBase
{

    private string aktualisVerzioField;

    private string desktopIdField;

    private string sAPVevoKodField;

    private System.DateTime utolsoFrissitesDatumaField;

    private bool utolsoFrissitesDatumaFieldSpecified;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public string AktualisVerzio
    {
        get
        {
            return this.aktualisVerzioField;
        }
        set
        {
            this.aktualisVerzioField = value;
        }
    }

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=1)]
    public string DesktopId
    {
        get
        {
            return this.desktopIdField;
        }
        set
        {
            this.desktopIdField = value;
        }
    }

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=2)]
    public string SAPVevoKod
    {
        get
        {
            return this.sAPVevoKodField;
        }
        set
        {
            this.sAPVevoKodField = value;
        }
    }

    [System.Xml.Serialization.XmlElementAttribute(Order=3)]
    public System.DateTime UtolsoFrissitesDatuma
    {
        get
        {
            return this.utolsoFrissitesDatumaField;
        }
        set
        {
            this.utolsoFrissitesDatumaField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool UtolsoFrissitesDatumaSpecified
    {
        get
        {
            return this.utolsoFrissitesDatumaFieldSpecified;
        }
        set
        {
            this.utolsoFrissitesDatumaFieldSpecified = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.datacontract.org/2004/07/CIKOnlineUpdater")]
public class UpdateRequestGlobalTorzs : UpdateRequestBase
{
    
    private GlobalTorzsTipusEnum torzsTipusField;
    
    private bool torzsTipusFieldSpecified;

    [System.Xml.Serialization.XmlElementAttribute(Order=0)]
    public GlobalTorzsTipusEnum TorzsTipus
    {
        get
        {
            return this.torzsTipusField;
        }
        set
        {
            this.torzsTipusField = value;
        }
    }
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool TorzsTipusSpecified
    {
        get
        {
            return this.torzsTipusFieldSpecified;
        }
        set
        {
            this.torzsTipusFieldSpecified = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.datacontract.org/2004/07/CIKOnlineUpdater")]
public class UpdateRequestTorzs : UpdateRequestBase
{
    
    private string aktivaciosKodField;
    
    private string titkositoKulcsField;
    
    private bool bGetRagszamField;
    
    private bool bGetRagszamFieldSpecified;
    
    private int iRagszamKategoriaField;
    
    private bool iRagszamKategoriaFieldSpecified;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public string AktivaciosKod
    {
        get
        {
            return this.aktivaciosKodField;
        }
        set
        {
            this.aktivaciosKodField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=1)]
    public string TitkositoKulcs
    {
        get
        {
            return this.titkositoKulcsField;
        }
        set
        {
            this.titkositoKulcsField = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=2)]
    public bool bGetRagszam
    {
        get
        {
            return this.bGetRagszamField;
        }
        set
        {
            this.bGetRagszamField = value;
        }
    }
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool bGetRagszamSpecified
    {
        get
        {
            return this.bGetRagszamFieldSpecified;
        }
        set
        {
            this.bGetRagszamFieldSpecified = value;
        }
    }
    
    [System.Xml.Serialization.XmlElementAttribute(Order=3)]
    public int iRagszamKategoria
    {
        get
        {
            return this.iRagszamKategoriaField;
        }
        set
        {
            this.iRagszamKategoriaField = value;
        }
    }
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool iRagszamKategoriaSpecified
    {
        get
        {
            return this.iRagszamKategoriaFieldSpecified;
        }
        set
        {
            this.iRagszamKategoriaFieldSpecified = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://xmlns.posta.hu/Common")]
public class ResponseHeaderType : RequestHeaderType
{
    
    private long responseRecordCountField;
    
    private bool responseRecordCountFieldSpecified;

    [System.Xml.Serialization.XmlElementAttribute(Order=0)]
    public long ResponseRecordCount
    {
        get
        {
            return this.responseRecordCountField;
        }
        set
        {
            this.responseRecordCountField = value;
        }
    }
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool ResponseRecordCountSpecified
    {
        get
        {
            return this.responseRecordCountFieldSpecified;
        }
        set
        {
            this.responseRecordCountFieldSpecified = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class getTeljesTorzs
{

    private UpdateRequestTorzs xoRequestField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestTorzs xoRequest
    {
        get
        {
            return this.xoRequestField;
        }
        set
        {
            this.xoRequestField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class getTeljesTorzsResponse
{

    private UpdateRequestResponse getTeljesTorzsResultField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestResponse getTeljesTorzsResult
    {
        get
        {
            return this.getTeljesTorzsResultField;
        }
        set
        {
            this.getTeljesTorzsResultField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class shallUpdateGlobal
{
    
    private UpdateRequestGlobalTorzs xoRequestField;
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestGlobalTorzs xoRequest
    {
        get
        {
            return this.xoRequestField;
        }
        set
        {
            this.xoRequestField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class shallUpdateGlobalResponse
{
    
    private UpdateRequestResponse shallUpdateGlobalResultField;
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestResponse shallUpdateGlobalResult
    {
        get
        {
            return this.shallUpdateGlobalResultField;
        }
        set
        {
            this.shallUpdateGlobalResultField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class UpdateGlobal
{

    private UpdateRequestGlobalTorzs xoRequestField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestGlobalTorzs xoRequest
    {
        get
        {
            return this.xoRequestField;
        }
        set
        {
            this.xoRequestField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class UpdateGlobalResponse
{
    
    private UpdateRequestResponse updateGlobalResultField;
    
    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestResponse UpdateGlobalResult
    {
        get
        {
            return this.updateGlobalResultField;
        }
        set
        {
            this.updateGlobalResultField = value;
        }
    }
}

// The body wrappers and message contracts below complete the svcutil output above for the
// operations of CIKOnlineUpdaterService (CIKOnlineUpdaterService.cs) that had none.

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class shallUpdateTorzs
{

    private UpdateRequestTorzs xoRequestField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestTorzs xoRequest
    {
        get
        {
            return this.xoRequestField;
        }
        set
        {
            this.xoRequestField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class shallUpdateTorzsResponse
{

    private UpdateRequestResponse shallUpdateTorzsResultField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestResponse shallUpdateTorzsResult
    {
        get
        {
            return this.shallUpdateTorzsResultField;
        }
        set
        {
            this.shallUpdateTorzsResultField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class UpdateTorzs
{

    private UpdateRequestTorzs xoRequestField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestTorzs xoRequest
    {
        get
        {
            return this.xoRequestField;
        }
        set
        {
            this.xoRequestField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class UpdateTorzsResponse
{

    private UpdateRequestResponse updateTorzsResultField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestResponse UpdateTorzsResult
    {
        get
        {
            return this.updateTorzsResultField;
        }
        set
        {
            this.updateTorzsResultField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class shallUpdateSoftware
{

    private UpdateRequestBase xoRequestField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestBase xoRequest
    {
        get
        {
            return this.xoRequestField;
        }
        set
        {
            this.xoRequestField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class shallUpdateSoftwareResponse
{

    private UpdateRequestResponse shallUpdateSoftwareResultField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestResponse shallUpdateSoftwareResult
    {
        get
        {
            return this.shallUpdateSoftwareResultField;
        }
        set
        {
            this.shallUpdateSoftwareResultField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class UpdateSoftware
{

    private UpdateRequestBase xoRequestField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestBase xoRequest
    {
        get
        {
            return this.xoRequestField;
        }
        set
        {
            this.xoRequestField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class UpdateSoftwareResponse
{

    private UpdateRequestResponse updateSoftwareResultField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestResponse UpdateSoftwareResult
    {
        get
        {
            return this.updateSoftwareResultField;
        }
        set
        {
            this.updateSoftwareResultField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class shallUpdateTorzsNoWait
{

    private UpdateRequestTorzs xoRequestField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestTorzs xoRequest
    {
        get
        {
            return this.xoRequestField;
        }
        set
        {
            this.xoRequestField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class shallUpdateTorzsNoWaitResponse
{

    private UpdateRequestResponse shallUpdateTorzsNoWaitResultField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestResponse shallUpdateTorzsNoWaitResult
    {
        get
        {
            return this.shallUpdateTorzsNoWaitResultField;
        }
        set
        {
            this.shallUpdateTorzsNoWaitResultField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class getTaskState
{

    private UpdateRequestTorzs xoRequestField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestTorzs xoRequest
    {
        get
        {
            return this.xoRequestField;
        }
        set
        {
            this.xoRequestField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class getTaskStateResponse
{

    private UpdateRequestResponse getTaskStateResultField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdateRequestResponse getTaskStateResult
    {
        get
        {
            return this.getTaskStateResultField;
        }
        set
        {
            this.getTaskStateResultField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class genericUpdaterFunction
{

    private UpdaterGenericRequest xoRequestField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdaterGenericRequest xoRequest
    {
        get
        {
            return this.xoRequestField;
        }
        set
        {
            this.xoRequestField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://posta.hu/BRITEVIACikOnlineUpdater")]
public class genericUpdaterFunctionResponse
{

    private UpdaterGenericResponse genericUpdaterFunctionResultField;

    [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
    public UpdaterGenericResponse genericUpdaterFunctionResult
    {
        get
        {
            return this.genericUpdaterFunctionResultField;
        }
        set
        {
            this.genericUpdaterFunctionResultField = value;
        }
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class getTeljesTorzsRequest
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public RequestHeaderType RequestHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public getTeljesTorzs getTeljesTorzs;

    public getTeljesTorzsRequest()
    {
    }

    public getTeljesTorzsRequest(RequestHeaderType RequestHeader, getTeljesTorzs getTeljesTorzs)
    {
        this.RequestHeader = RequestHeader;
        this.getTeljesTorzs = getTeljesTorzs;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class getTeljesTorzsResponse1
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public ResponseHeaderType ResponseHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public getTeljesTorzsResponse getTeljesTorzsResponse;

    public getTeljesTorzsResponse1()
    {
    }

    public getTeljesTorzsResponse1(ResponseHeaderType ResponseHeader, getTeljesTorzsResponse getTeljesTorzsResponse)
    {
        this.ResponseHeader = ResponseHeader;
        this.getTeljesTorzsResponse = getTeljesTorzsResponse;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class shallUpdateGlobalRequest
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public RequestHeaderType RequestHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public shallUpdateGlobal shallUpdateGlobal;

    public shallUpdateGlobalRequest()
    {
    }

    public shallUpdateGlobalRequest(RequestHeaderType RequestHeader, shallUpdateGlobal shallUpdateGlobal)
    {
        this.RequestHeader = RequestHeader;
        this.shallUpdateGlobal = shallUpdateGlobal;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class shallUpdateGlobalResponse1
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public ResponseHeaderType ResponseHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public shallUpdateGlobalResponse shallUpdateGlobalResponse;

    public shallUpdateGlobalResponse1()
    {
    }

    public shallUpdateGlobalResponse1(ResponseHeaderType ResponseHeader, shallUpdateGlobalResponse shallUpdateGlobalResponse)
    {
        this.ResponseHeader = ResponseHeader;
        this.shallUpdateGlobalResponse = shallUpdateGlobalResponse;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class UpdateGlobalRequest
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public RequestHeaderType RequestHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public UpdateGlobal UpdateGlobal;

    public UpdateGlobalRequest()
    {
    }

    public UpdateGlobalRequest(RequestHeaderType RequestHeader, UpdateGlobal UpdateGlobal)
    {
        this.RequestHeader = RequestHeader;
        this.UpdateGlobal = UpdateGlobal;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class UpdateGlobalResponse1
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public ResponseHeaderType ResponseHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public UpdateGlobalResponse UpdateGlobalResponse;

    public UpdateGlobalResponse1()
    {
    }

    public UpdateGlobalResponse1(ResponseHeaderType ResponseHeader, UpdateGlobalResponse UpdateGlobalResponse)
    {
        this.ResponseHeader = ResponseHeader;
        this.UpdateGlobalResponse = UpdateGlobalResponse;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class shallUpdateTorzsRequest
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public RequestHeaderType RequestHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public shallUpdateTorzs shallUpdateTorzs;

    public shallUpdateTorzsRequest()
    {
    }

    public shallUpdateTorzsRequest(RequestHeaderType RequestHeader, shallUpdateTorzs shallUpdateTorzs)
    {
        this.RequestHeader = RequestHeader;
        this.shallUpdateTorzs = shallUpdateTorzs;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class shallUpdateTorzsResponse1
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public ResponseHeaderType ResponseHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public shallUpdateTorzsResponse shallUpdateTorzsResponse;

    public shallUpdateTorzsResponse1()
    {
    }

    public shallUpdateTorzsResponse1(ResponseHeaderType ResponseHeader, shallUpdateTorzsResponse shallUpdateTorzsResponse)
    {
        this.ResponseHeader = ResponseHeader;
        this.shallUpdateTorzsResponse = shallUpdateTorzsResponse;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class UpdateTorzsRequest
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public RequestHeaderType RequestHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public UpdateTorzs UpdateTorzs;

    public UpdateTorzsRequest()
    {
    }

    public UpdateTorzsRequest(RequestHeaderType RequestHeader, UpdateTorzs UpdateTorzs)
    {
        this.RequestHeader = RequestHeader;
        this.UpdateTorzs = UpdateTorzs;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class UpdateTorzsResponse1
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public ResponseHeaderType ResponseHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public UpdateTorzsResponse UpdateTorzsResponse;

    public UpdateTorzsResponse1()
    {
    }

    public UpdateTorzsResponse1(ResponseHeaderType ResponseHeader, UpdateTorzsResponse UpdateTorzsResponse)
    {
        this.ResponseHeader = ResponseHeader;
        this.UpdateTorzsResponse = UpdateTorzsResponse;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class shallUpdateSoftwareRequest
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public RequestHeaderType RequestHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public shallUpdateSoftware shallUpdateSoftware;

    public shallUpdateSoftwareRequest()
    {
    }

    public shallUpdateSoftwareRequest(RequestHeaderType RequestHeader, shallUpdateSoftware shallUpdateSoftware)
    {
        this.RequestHeader = RequestHeader;
        this.shallUpdateSoftware = shallUpdateSoftware;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class shallUpdateSoftwareResponse1
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public ResponseHeaderType ResponseHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public shallUpdateSoftwareResponse shallUpdateSoftwareResponse;

    public shallUpdateSoftwareResponse1()
    {
    }

    public shallUpdateSoftwareResponse1(ResponseHeaderType ResponseHeader, shallUpdateSoftwareResponse shallUpdateSoftwareResponse)
    {
        this.ResponseHeader = ResponseHeader;
        this.shallUpdateSoftwareResponse = shallUpdateSoftwareResponse;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class UpdateSoftwareRequest
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public RequestHeaderType RequestHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public UpdateSoftware UpdateSoftware;

    public UpdateSoftwareRequest()
    {
    }

    public UpdateSoftwareRequest(RequestHeaderType RequestHeader, UpdateSoftware UpdateSoftware)
    {
        this.RequestHeader = RequestHeader;
        this.UpdateSoftware = UpdateSoftware;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class UpdateSoftwareResponse1
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public ResponseHeaderType ResponseHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public UpdateSoftwareResponse UpdateSoftwareResponse;

    public UpdateSoftwareResponse1()
    {
    }

    public UpdateSoftwareResponse1(ResponseHeaderType ResponseHeader, UpdateSoftwareResponse UpdateSoftwareResponse)
    {
        this.ResponseHeader = ResponseHeader;
        this.UpdateSoftwareResponse = UpdateSoftwareResponse;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class shallUpdateTorzsNoWaitRequest
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public RequestHeaderType RequestHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public shallUpdateTorzsNoWait shallUpdateTorzsNoWait;

    public shallUpdateTorzsNoWaitRequest()
    {
    }

    public shallUpdateTorzsNoWaitRequest(RequestHeaderType RequestHeader, shallUpdateTorzsNoWait shallUpdateTorzsNoWait)
    {
        this.RequestHeader = RequestHeader;
        this.shallUpdateTorzsNoWait = shallUpdateTorzsNoWait;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class shallUpdateTorzsNoWaitResponse1
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public ResponseHeaderType ResponseHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public shallUpdateTorzsNoWaitResponse shallUpdateTorzsNoWaitResponse;

    public shallUpdateTorzsNoWaitResponse1()
    {
    }

    public shallUpdateTorzsNoWaitResponse1(ResponseHeaderType ResponseHeader, shallUpdateTorzsNoWaitResponse shallUpdateTorzsNoWaitResponse)
    {
        this.ResponseHeader = ResponseHeader;
        this.shallUpdateTorzsNoWaitResponse = shallUpdateTorzsNoWaitResponse;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class getTaskStateRequest
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public RequestHeaderType RequestHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public getTaskState getTaskState;

    public getTaskStateRequest()
    {
    }

    public getTaskStateRequest(RequestHeaderType RequestHeader, getTaskState getTaskState)
    {
        this.RequestHeader = RequestHeader;
        this.getTaskState = getTaskState;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class getTaskStateResponse1
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public ResponseHeaderType ResponseHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public getTaskStateResponse getTaskStateResponse;

    public getTaskStateResponse1()
    {
    }

    public getTaskStateResponse1(ResponseHeaderType ResponseHeader, getTaskStateResponse getTaskStateResponse)
    {
        this.ResponseHeader = ResponseHeader;
        this.getTaskStateResponse = getTaskStateResponse;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class genericUpdaterFunctionRequest
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public RequestHeaderType RequestHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public genericUpdaterFunction genericUpdaterFunction;

    public genericUpdaterFunctionRequest()
    {
    }

    public genericUpdaterFunctionRequest(RequestHeaderType RequestHeader, genericUpdaterFunction genericUpdaterFunction)
    {
        this.RequestHeader = RequestHeader;
        this.genericUpdaterFunction = genericUpdaterFunction;
    }
}

[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
[System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
public partial class genericUpdaterFunctionResponse1
{

    [System.ServiceModel.MessageHeaderAttribute(Namespace="http://xmlns.posta.hu/Common")]
    public ResponseHeaderType ResponseHeader;

    [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://posta.hu/BRITEVIACikOnlineUpdater", Order=0)]
    public genericUpdaterFunctionResponse genericUpdaterFunctionResponse;

    public genericUpdaterFunctionResponse1()
    {
    }

    public genericUpdaterFunctionResponse1(ResponseHeaderType ResponseHeader, genericUpdaterFunctionResponse genericUpdaterFunctionResponse)
    {
        this.ResponseHeader = ResponseHeader;
        this.genericUpdaterFunctionResponse = genericUpdaterFunctionResponse;
    }
}
