<%@ WebHandler Language="C#" Class="QualaRia.Modules.FeedHandler.Feed" %>
