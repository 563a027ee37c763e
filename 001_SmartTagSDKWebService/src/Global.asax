<%@ Application Inherits="SmartTagSDKWebService.Global" %>
