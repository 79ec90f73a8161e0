<%@ WebHandler Language="C#" Class="QualaRia.Modules.Twitter.SearchHandler" %>
