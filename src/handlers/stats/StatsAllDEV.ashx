<%@ WebHandler Language="VB" Class="handlers_stats_StatsAllDEV" %>
