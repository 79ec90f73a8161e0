<%@ WebHandler Language="C#" Class="QualaRia.Modules.Twitter.SettingsHandler" %>
