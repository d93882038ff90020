<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.frmDisplayImage" %>
