<%@ WebService Language="VB" Class="mobileEngine.mobile" %>
