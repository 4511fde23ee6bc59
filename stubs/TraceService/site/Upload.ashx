<%@ WebHandler Language="C#" Class="TraceServiceStub.UploadHandler" %>
