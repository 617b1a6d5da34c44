<%@ WebService Language="C#" Class="LanraLorSvc1" %>
