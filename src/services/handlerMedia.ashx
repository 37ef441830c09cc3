<%@ WebHandler Language="vb" CodeBehind="handlerMedia.ashx.vb" Class="DrataVik.Prospect.handlerMedia" %>
