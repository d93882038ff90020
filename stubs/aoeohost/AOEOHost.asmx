<%@ WebService Language="C#" Class="AOEOHost.AOEOHost" %>
