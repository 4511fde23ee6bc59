<%@ WebService Language="C#" Class="TraceServiceStub.TraceService" %>
