[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
public class CIKOnlineUpdaterServiceClient : System.ServiceModel.ClientBase<CIKOnlineUpdaterService>, CIKOnlineUpdaterService {
    
    public CIKOnlineUpdaterServiceClient() {
    }
    
    public CIKOnlineUpdaterServiceClient(string endpointConfigurationName) : 
            base(endpointConfigurationName) {
    }
    
    public CIKOnlineUpdaterServiceClient(string endpointConfigurationName, string remoteAddress) : 
            base(endpointConfigurationName, remoteAddress) {
    }
    
    public CIKOnlineUpdaterServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
            base(endpointConfigurationName, remoteAddress) {
    }
    
    public CIKOnlineUpdaterServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
            base(binding, remoteAddress) {
    }
    
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    getTeljesTorzsResponse1 CIKOnlineUpdaterService.getTeljesTorzs(getTeljesTorzsRequest request) {
        return base.Channel.getTeljesTorzs(request);
    }
    
    public ResponseHeaderType getTeljesTorzs(RequestHeaderType RequestHeader, getTeljesTorzs getTeljesTorzs1, out getTeljesTorzsResponse getTeljesTorzsResponse) {
        getTeljesTorzsRequest inValue = new getTeljesTorzsRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.getTeljesTorzs = getTeljesTorzs1;
        getTeljesTorzsResponse1 retVal = ((CIKOnlineUpdaterService)(this)).getTeljesTorzs(inValue);
        getTeljesTorzsResponse = retVal.getTeljesTorzsResponse;
        return retVal.ResponseHeader;
    }
    
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    System.Threading.Tasks.Task<getTeljesTorzsResponse1> CIKOnlineUpdaterService.getTeljesTorzsAsync(getTeljesTorzsRequest request) {
        return base.Channel.getTeljesTorzsAsync(request);
    }
    
    public System.Threading.Tasks.Task<getTeljesTorzsResponse1> getTeljesTorzsAsync(RequestHeaderType RequestHeader, getTeljesTorzs getTeljesTorzs) {
        getTeljesTorzsRequest inValue = new getTeljesTorzsRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.getTeljesTorzs = getTeljesTorzs;
        return ((CIKOnlineUpdaterService)(this)).getTeljesTorzsAsync(inValue);
    }
    
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    shallUpdateGlobalResponse1 CIKOnlineUpdaterService.shallUpdateGlobal(shallUpdateGlobalRequest request) {
        return base.Channel.shallUpdateGlobal(request);
    }
    
    public ResponseHeaderType shallUpdateGlobal(RequestHeaderType RequestHeader, shallUpdateGlobal shallUpdateGlobal1, out shallUpdateGlobalResponse shallUpdateGlobalResponse) {
        shallUpdateGlobalRequest inValue = new shallUpdateGlobalRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.shallUpdateGlobal = shallUpdateGlobal1;
        shallUpdateGlobalResponse1 retVal = ((CIKOnlineUpdaterService)(this)).shallUpdateGlobal(inValue);
        shallUpdateGlobalResponse = retVal.shallUpdateGlobalResponse;
        return retVal.ResponseHeader;
    }
    
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    System.Threading.Tasks.Task<shallUpdateGlobalResponse1> CIKOnlineUpdaterService.shallUpdateGlobalAsync(shallUpdateGlobalRequest request) {
        return base.Channel.shallUpdateGlobalAsync(request);
    }
    
    public System.Threading.Tasks.Task<shallUpdateGlobalResponse1> shallUpdateGlobalAsync(RequestHeaderType RequestHeader, shallUpdateGlobal shallUpdateGlobal) {
        shallUpdateGlobalRequest inValue = new shallUpdateGlobalRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.shallUpdateGlobal = shallUpdateGlobal;
        return ((CIKOnlineUpdaterService)(this)).shallUpdateGlobalAsync(inValue);
    }
    
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    UpdateGlobalResponse1 CIKOnlineUpdaterService.UpdateGlobal(UpdateGlobalRequest request) {
        return base.Channel.UpdateGlobal(request);
    }
    
    public ResponseHeaderType UpdateGlobal(RequestHeaderType RequestHeader, UpdateGlobal UpdateGlobal1, out UpdateGlobalResponse UpdateGlobalResponse) {
        UpdateGlobalRequest inValue = new UpdateGlobalRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.UpdateGlobal = UpdateGlobal1;
        UpdateGlobalResponse1 retVal = ((CIKOnlineUpdaterService)(this)).UpdateGlobal(inValue);
        UpdateGlobalResponse = retVal.UpdateGlobalResponse;
        return retVal.ResponseHeader;
    }
    
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    System.Threading.Tasks.Task<UpdateGlobalResponse1> CIKOnlineUpdaterService.UpdateGlobalAsync(UpdateGlobalRequest request) {
        return base.Channel.UpdateGlobalAsync(request);
    }
    
    public System.Threading.Tasks.Task<UpdateGlobalResponse1> UpdateGlobalAsync(RequestHeaderType RequestHeader, UpdateGlobal UpdateGlobal) {
        UpdateGlobalRequest inValue = new UpdateGlobalRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.UpdateGlobal = UpdateGlobal;
        return ((CIKOnlineUpdaterService)(this)).UpdateGlobalAsync(inValue);
    }
    
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    shallUpdateTorzsResponse1 CIKOnlineUpdaterService.shallUpdateTorzs(shallUpdateTorzsRequest request) {
        return base.Channel.shallUpdateTorzs(request);
    }
    
    public ResponseHeaderType shallUpdateTorzs(RequestHeaderType RequestHeader, shallUpdateTorzs shallUpdateTorzs1, out shallUpdateTorzsResponse shallUpdateTorzsResponse) {
        shallUpdateTorzsRequest inValue = new shallUpdateTorzsRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.shallUpdateTorzs = shallUpdateTorzs1;
        shallUpdateTorzsResponse1 retVal = ((CIKOnlineUpdaterService)(this)).shallUpdateTorzs(inValue);
        shallUpdateTorzsResponse = retVal.shallUpdateTorzsResponse;
        return retVal.ResponseHeader;
    }
    
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    System.Threading.Tasks.Task<shallUpdateTorzsResponse1> CIKOnlineUpdaterService.shallUpdateTorzsAsync(shallUpdateTorzsRequest request) {
        return base.Channel.shallUpdateTorzsAsync(request);
    }
    
    public System.Threading.Tasks.Task<shallUpdateTorzsResponse1> shallUpdateTorzsAsync(RequestHeaderType RequestHeader, shallUpdateTorzs shallUpdateTorzs) {
        shallUpdateTorzsRequest inValue = new shallUpdateTorzsRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.shallUpdateTorzs = shallUpdateTorzs;
        return ((CIKOnlineUpdaterService)(this)).shallUpdateTorzsAsync(inValue);
    }
    
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    UpdateTorzsResponse1 CIKOnlineUpdaterService.UpdateTorzs(UpdateTorzsRequest request) {
        return base.Channel.UpdateTorzs(request);
    }
    
    public ResponseHeaderType UpdateTorzs(RequestHeaderType RequestHeader, UpdateTorzs UpdateTorzs1, out UpdateTorzsResponse UpdateTorzsResponse) {
        UpdateTorzsRequest inValue = new UpdateTorzsRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.UpdateTorzs = UpdateTorzs1;
        UpdateTorzsResponse1 retVal = ((CIKOnlineUpdaterService)(this)).UpdateTorzs(inValue);
        UpdateTorzsResponse = retVal.UpdateTorzsResponse;
        return retVal.ResponseHeader;
    }
    
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    System.Threading.Tasks.Task<UpdateTorzsResponse1> CIKOnlineUpdaterService.UpdateTorzsAsync(UpdateTorzsRequest request) {
        return base.Channel.UpdateTorzsAsync(request);
    }
    
    public System.Threading.Tasks.Task<UpdateTorzsResponse1> UpdateTorzsAsync(RequestHeaderType RequestHeader, UpdateTorzs UpdateTorzs) {
        UpdateTorzsRequest inValue = new UpdateTorzsRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.UpdateTorzs = UpdateTorzs;
        return ((CIKOnlineUpdaterService)(this)).UpdateTorzsAsync(inValue);
    }

    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    shallUpdateSoftwareResponse1 CIKOnlineUpdaterService.shallUpdateSoftware(shallUpdateSoftwareRequest request) {
        return base.Channel.shallUpdateSoftware(request);
    }

    public ResponseHeaderType shallUpdateSoftware(RequestHeaderType RequestHeader, shallUpdateSoftware shallUpdateSoftware1, out shallUpdateSoftwareResponse shallUpdateSoftwareResponse) {
        shallUpdateSoftwareRequest inValue = new shallUpdateSoftwareRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.shallUpdateSoftware = shallUpdateSoftware1;
        shallUpdateSoftwareResponse1 retVal = ((CIKOnlineUpdaterService)(this)).shallUpdateSoftware(inValue);
        shallUpdateSoftwareResponse = retVal.shallUpdateSoftwareResponse;
        return retVal.ResponseHeader;
    }

    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    System.Threading.Tasks.Task<shallUpdateSoftwareResponse1> CIKOnlineUpdaterService.shallUpdateSoftwareAsync(shallUpdateSoftwareRequest request) {
        return base.Channel.shallUpdateSoftwareAsync(request);
    }

    public System.Threading.Tasks.Task<shallUpdateSoftwareResponse1> shallUpdateSoftwareAsync(RequestHeaderType RequestHeader, shallUpdateSoftware shallUpdateSoftware) {
        shallUpdateSoftwareRequest inValue = new shallUpdateSoftwareRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.shallUpdateSoftware = shallUpdateSoftware;
        return ((CIKOnlineUpdaterService)(this)).shallUpdateSoftwareAsync(inValue);
    }

    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    UpdateSoftwareResponse1 CIKOnlineUpdaterService.UpdateSoftware(UpdateSoftwareRequest request) {
        return base.Channel.UpdateSoftware(request);
    }

    public ResponseHeaderType UpdateSoftware(RequestHeaderType RequestHeader, UpdateSoftware UpdateSoftware1, out UpdateSoftwareResponse UpdateSoftwareResponse) {
        UpdateSoftwareRequest inValue = new UpdateSoftwareRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.UpdateSoftware = UpdateSoftware1;
        UpdateSoftwareResponse1 retVal = ((CIKOnlineUpdaterService)(this)).UpdateSoftware(inValue);
        UpdateSoftwareResponse = retVal.UpdateSoftwareResponse;
        return retVal.ResponseHeader;
    }

    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    System.Threading.Tasks.Task<UpdateSoftwareResponse1> CIKOnlineUpdaterService.UpdateSoftwareAsync(UpdateSoftwareRequest request) {
        return base.Channel.UpdateSoftwareAsync(request);
    }

    public System.Threading.Tasks.Task<UpdateSoftwareResponse1> UpdateSoftwareAsync(RequestHeaderType RequestHeader, UpdateSoftware UpdateSoftware) {
        UpdateSoftwareRequest inValue = new UpdateSoftwareRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.UpdateSoftware = UpdateSoftware;
        return ((CIKOnlineUpdaterService)(this)).UpdateSoftwareAsync(inValue);
    }

    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    shallUpdateTorzsNoWaitResponse1 CIKOnlineUpdaterService.shallUpdateTorzsNoWait(shallUpdateTorzsNoWaitRequest request) {
        return base.Channel.shallUpdateTorzsNoWait(request);
    }

    public ResponseHeaderType shallUpdateTorzsNoWait(RequestHeaderType RequestHeader, shallUpdateTorzsNoWait shallUpdateTorzsNoWait1, out shallUpdateTorzsNoWaitResponse shallUpdateTorzsNoWaitResponse) {
        shallUpdateTorzsNoWaitRequest inValue = new shallUpdateTorzsNoWaitRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.shallUpdateTorzsNoWait = shallUpdateTorzsNoWait1;
        shallUpdateTorzsNoWaitResponse1 retVal = ((CIKOnlineUpdaterService)(this)).shallUpdateTorzsNoWait(inValue);
        shallUpdateTorzsNoWaitResponse = retVal.shallUpdateTorzsNoWaitResponse;
        return retVal.ResponseHeader;
    }

    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    System.Threading.Tasks.Task<shallUpdateTorzsNoWaitResponse1> CIKOnlineUpdaterService.shallUpdateTorzsNoWaitAsync(shallUpdateTorzsNoWaitRequest request) {
        return base.Channel.shallUpdateTorzsNoWaitAsync(request);
    }

    public System.Threading.Tasks.Task<shallUpdateTorzsNoWaitResponse1> shallUpdateTorzsNoWaitAsync(RequestHeaderType RequestHeader, shallUpdateTorzsNoWait shallUpdateTorzsNoWait) {
        shallUpdateTorzsNoWaitRequest inValue = new shallUpdateTorzsNoWaitRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.shallUpdateTorzsNoWait = shallUpdateTorzsNoWait;
        return ((CIKOnlineUpdaterService)(this)).shallUpdateTorzsNoWaitAsync(inValue);
    }

    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    getTaskStateResponse1 CIKOnlineUpdaterService.getTaskState(getTaskStateRequest request) {
        return base.Channel.getTaskState(request);
    }

    public ResponseHeaderType getTaskState(RequestHeaderType RequestHeader, getTaskState getTaskState1, out getTaskStateResponse getTaskStateResponse) {
        getTaskStateRequest inValue = new getTaskStateRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.getTaskState = getTaskState1;
        getTaskStateResponse1 retVal = ((CIKOnlineUpdaterService)(this)).getTaskState(inValue);
        getTaskStateResponse = retVal.getTaskStateResponse;
        return retVal.ResponseHeader;
    }

    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    System.Threading.Tasks.Task<getTaskStateResponse1> CIKOnlineUpdaterService.getTaskStateAsync(getTaskStateRequest request) {
        return base.Channel.getTaskStateAsync(request);
    }

    public System.Threading.Tasks.Task<getTaskStateResponse1> getTaskStateAsync(RequestHeaderType RequestHeader, getTaskState getTaskState) {
        getTaskStateRequest inValue = new getTaskStateRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.getTaskState = getTaskState;
        return ((CIKOnlineUpdaterService)(this)).getTaskStateAsync(inValue);
    }

    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    genericUpdaterFunctionResponse1 CIKOnlineUpdaterService.genericUpdaterFunction(genericUpdaterFunctionRequest request) {
        return base.Channel.genericUpdaterFunction(request);
    }

    public ResponseHeaderType genericUpdaterFunction(RequestHeaderType RequestHeader, genericUpdaterFunction genericUpdaterFunction1, out genericUpdaterFunctionResponse genericUpdaterFunctionResponse) {
        genericUpdaterFunctionRequest inValue = new genericUpdaterFunctionRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.genericUpdaterFunction = genericUpdaterFunction1;
        genericUpdaterFunctionResponse1 retVal = ((CIKOnlineUpdaterService)(this)).genericUpdaterFunction(inValue);
        genericUpdaterFunctionResponse = retVal.genericUpdaterFunctionResponse;
        return retVal.ResponseHeader;
    }

    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    System.Threading.Tasks.Task<genericUpdaterFunctionResponse1> CIKOnlineUpdaterService.genericUpdaterFunctionAsync(genericUpdaterFunctionRequest request) {
        return base.Channel.genericUpdaterFunctionAsync(request);
    }

    public System.Threading.Tasks.Task<genericUpdaterFunctionResponse1> genericUpdaterFunctionAsync(RequestHeaderType RequestHeader, genericUpdaterFunction genericUpdaterFunction) {
        genericUpdaterFunctionRequest inValue = new genericUpdaterFunctionRequest();
        inValue.RequestHeader = RequestHeader;
        inValue.genericUpdaterFunction = genericUpdaterFunction;
        return ((CIKOnlineUpdaterService)(this)).genericUpdaterFunctionAsync(inValue);
    }
}
