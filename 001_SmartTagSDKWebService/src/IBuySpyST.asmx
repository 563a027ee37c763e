<%@ WebService Class="SmartTagSDKWebService.IBuySpyST" %>
