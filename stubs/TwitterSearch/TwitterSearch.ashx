<%@ WebHandler Language="C#" Class="TwitterSearch.SearchService" %>
