<%@ WebService Language="C#" Class="MESws.wsInvoke" %>
