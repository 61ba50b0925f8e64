<%@ Page AutoEventWireup="false" Inherits="PFAjaxRequest" EnableViewState="false" %>
