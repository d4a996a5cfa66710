/// <remarks/>
[global::System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[global::System.SerializableAttribute()]
[global::System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.datacontract.org/2004/07/CIKOnlineUpdater")]
public enum ResponseTypeEnum {
    
    /// <remarks/>
    TryLater,
    
    /// <remarks/>
    DoNothing,
    
    /// <remarks/>
    YesPlease,
}

/// <remarks/>
[global::System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "4.8.3928.0")]
[global::System.SerializableAttribute()]
[global::System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schemas.datacontract.org/2004/07/CIKOnlineUpdater")]
public enum GlobalTorzsTipusEnum {
    
    /// <remarks/>
    iranyitoszamok = 0,
    
    /// <remarks/>
    cimadatok = 1,
    
    /// <remarks/>
    jellegek = 2,
    
    /// <remarks/>
    kozteruletek = 3,
    
    /// <remarks/>
    korzetszamok = 4,
    
    /// <remarks/>
    szolgparam = 5,
    
    /// <remarks/>
    idoablak = 6,
    
    /// <remarks/>
    hulladek = 7,
    
    /// <remarks/>
    orszag = 8,
    
    /// <remarks/>
    valuta = 9,
    
    /// <remarks/>
    valasztas = 10,
}

/// <remarks/>
[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[global::System.ServiceModel.ServiceContractAttribute(Namespace="http://updater.example/BRITEVIACikOnlineUpdater", ConfigurationName="CIKOnlineUpdaterService")]
public interface CIKOnlineUpdaterService {
    
    // CODEGEN: Generating message contract since the operation getTeljesTorzs is neither RPC nor document wrapped.
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/getTeljesTorzs", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/getTeljesTorzsResponse")]
    [global::System.ServiceModel.XmlSerializerFormatAttribute()]
    getTeljesTorzsResponse1 getTeljesTorzs(getTeljesTorzsRequest request);
    
    /// <summary>
    /// Task-based twin of getTeljesTorzs. WCF pairs a method whose name is another operation's name
    /// plus Async when both carry the same Action and ReplyAction, so the two describe one
    /// request-reply exchange and send the same getTeljesTorzsRequest message. Awaiting the task
    /// gives the same getTeljesTorzsResponse1 that the blocking call returns.
    /// </summary>
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/getTeljesTorzs", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/getTeljesTorzsResponse")]
    global::System.Threading.Tasks.Task<getTeljesTorzsResponse1> getTeljesTorzsAsync(getTeljesTorzsRequest request);
    
    // CODEGEN: Generating message contract since the operation shallUpdateGlobal is neither RPC nor document wrapped.
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateGlobal", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateGlobalResponse")]
    [global::System.ServiceModel.XmlSerializerFormatAttribute()]
    shallUpdateGlobalResponse1 shallUpdateGlobal(shallUpdateGlobalRequest request);
    
    /// <summary>
    /// XmlSerializerFormat appears only on the synchronous shallUpdateGlobal because WCF requires
    /// any extra attributes of a matched pair to sit on the synchronous method. It still governs
    /// this asynchronous call, so the message contract is written with XmlSerializer rather than
    /// the data contract serializer.
    /// </summary>
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateGlobal", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateGlobalResponse")]
    global::System.Threading.Tasks.Task<shallUpdateGlobalResponse1> shallUpdateGlobalAsync(shallUpdateGlobalRequest request);
    
    // CODEGEN: Generating message contract since the operation UpdateGlobal is neither RPC nor document wrapped.
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/UpdateGlobal", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/UpdateGlobalResponse")]
    [global::System.ServiceModel.XmlSerializerFormatAttribute()]
    UpdateGlobalResponse1 UpdateGlobal(UpdateGlobalRequest request);
    
    /// <summary>
    /// The Action and ReplyAction strings are the SOAP action headers the service dispatches on and
    /// the reply is expected to carry. They follow the pattern of contract URI plus operation name,
    /// with Response appended for the reply, and must stay identical to those of UpdateGlobal
    /// above.
    /// </summary>
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/UpdateGlobal", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/UpdateGlobalResponse")]
    global::System.Threading.Tasks.Task<UpdateGlobalResponse1> UpdateGlobalAsync(UpdateGlobalRequest request);
    
    // CODEGEN: Generating message contract since the operation shallUpdateTorzs is neither RPC nor document wrapped.
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateTorzs", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateTorzsResponse")]
    [global::System.ServiceModel.XmlSerializerFormatAttribute()]
    shallUpdateTorzsResponse1 shallUpdateTorzs(shallUpdateTorzsRequest request);
    
    /// <summary>
    /// The returned task completes when the shallUpdateTorzs reply arrives. A fault or
    /// communication error surfaces as an exception when the task is awaited rather than at the
    /// call, so a caller that starts the task and never awaits it does not see those errors.
    /// </summary>
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateTorzs", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateTorzsResponse")]
    global::System.Threading.Tasks.Task<shallUpdateTorzsResponse1> shallUpdateTorzsAsync(shallUpdateTorzsRequest request);
    
    // CODEGEN: Generating message contract since the operation UpdateTorzs is neither RPC nor document wrapped.
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/UpdateTorzs", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/UpdateTorzsResponse")]
    [global::System.ServiceModel.XmlSerializerFormatAttribute()]
    UpdateTorzsResponse1 UpdateTorzs(UpdateTorzsRequest request);
    
    /// <summary>
    /// Shares the UpdateTorzsRequest message type with the blocking UpdateTorzs, so a caller can
    /// switch between the two forms without building the request differently. Only the way the
    /// UpdateTorzsResponse1 reply is delivered changes.
    /// </summary>
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/UpdateTorzs", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/UpdateTorzsResponse")]
    global::System.Threading.Tasks.Task<UpdateTorzsResponse1> UpdateTorzsAsync(UpdateTorzsRequest request);
    
    // CODEGEN: Generating message contract since the operation shallUpdateSoftware is neither RPC nor document wrapped.
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateSoftware", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateSoftwareResponse")]
    [global::System.ServiceModel.XmlSerializerFormatAttribute()]
    shallUpdateSoftwareResponse1 shallUpdateSoftware(shallUpdateSoftwareRequest request);
    
    /// <summary>
    /// The pair maps to a single operation named shallUpdateSoftware, so a client built from this
    /// interface exposes one operation on the wire, and either method produces the same request
    /// message.
    /// </summary>
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateSoftware", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateSoftwareResponse")]
    global::System.Threading.Tasks.Task<shallUpdateSoftwareResponse1> shallUpdateSoftwareAsync(shallUpdateSoftwareRequest request);
    
    // CODEGEN: Generating message contract since the operation UpdateSoftware is neither RPC nor document wrapped.
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/UpdateSoftware", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/UpdateSoftwareResponse")]
    [global::System.ServiceModel.XmlSerializerFormatAttribute()]
    UpdateSoftwareResponse1 UpdateSoftware(UpdateSoftwareRequest request);
    
    /// <summary>
    /// Awaitable form of UpdateSoftware. The calling thread is not blocked while the reply is
    /// pending, which matters for callers on a user interface thread.
    /// </summary>
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/UpdateSoftware", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/UpdateSoftwareResponse")]
    global::System.Threading.Tasks.Task<UpdateSoftwareResponse1> UpdateSoftwareAsync(UpdateSoftwareRequest request);
    
    // CODEGEN: Generating message contract since the operation shallUpdateTorzsNoWait is neither RPC nor document wrapped.
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateTorzsNoWait", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateTorzsNoWaitResponse")]
    [global::System.ServiceModel.XmlSerializerFormatAttribute()]
    shallUpdateTorzsNoWaitResponse1 shallUpdateTorzsNoWait(shallUpdateTorzsNoWaitRequest request);
    
    /// <summary>
    /// Follows the same pairing rule as the other asynchronous methods: the name
    /// shallUpdateTorzsNoWait plus Async, together with identical action strings, ties this method
    /// to the synchronous shallUpdateTorzsNoWait.
    /// </summary>
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateTorzsNoWait", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/shallUpdateTorzsNoWaitResponse")]
    global::System.Threading.Tasks.Task<shallUpdateTorzsNoWaitResponse1> shallUpdateTorzsNoWaitAsync(shallUpdateTorzsNoWaitRequest request);
    
    // CODEGEN: Generating message contract since the operation getTaskState is neither RPC nor document wrapped.
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/getTaskState", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/getTaskStateResponse")]
    [global::System.ServiceModel.XmlSerializerFormatAttribute()]
    getTaskStateResponse1 getTaskState(getTaskStateRequest request);
    
    /// <summary>
    /// Awaitable form of getTaskState, using the same getTaskStateRequest and getTaskStateResponse1
    /// message contracts. Renaming either method alone breaks the pairing, and WCF then rejects the
    /// contract because two operations claim one Action.
    /// </summary>
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/getTaskState", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/getTaskStateResponse")]
    global::System.Threading.Tasks.Task<getTaskStateResponse1> getTaskStateAsync(getTaskStateRequest request);
    
    // CODEGEN: Generating message contract since the operation genericUpdaterFunction is neither RPC nor document wrapped.
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/genericUpdaterFunction", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/genericUpdaterFunctionResponse")]
    [global::System.ServiceModel.XmlSerializerFormatAttribute()]
    genericUpdaterFunctionResponse1 genericUpdaterFunction(genericUpdaterFunctionRequest request);
    
    /// <summary>
    /// Asynchronous form of genericUpdaterFunction. The ConfigurationName on the contract,
    /// CIKOnlineUpdaterService, is the name client endpoint configuration refers to when a channel
    /// for this interface is created from configuration. The explicit Action strings let the
    /// actions use a different base URI from the contract namespace.
    /// </summary>
    [global::System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CIKOnlineUpdaterService/genericUpdaterFunction", ReplyAction="http://tempuri.org/CIKOnlineUpdaterService/genericUpdaterFunctionResponse")]
    global::System.Threading.Tasks.Task<genericUpdaterFunctionResponse1> genericUpdaterFunctionAsync(genericUpdaterFunctionRequest request);
}
