<%@ WebService Language="VB" Class="SkateServicesStub.SkateServices, SkateServicesStub" %>
