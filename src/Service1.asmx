<%@ WebService Language="VB" CodeBehind="Service1.asmx.vb" Class="WSPOS.Service1" %>
