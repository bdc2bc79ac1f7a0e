<%-- Stand-in for the product's web control-center service; its class is built from WebControlCenter.vb into bin/. --%>
<%@ WebService Language="VB" Class="WebControlCenterStandIn.WebControlCenter" %>
