/*
 * Declares the status categories and handler signatures for CGridClient's events: results and
 * failures keyed by an id string, final success and fail counts, status text and per-job status.
 */
using System;

namespace ExcelGrid.GridClient
{
	/// <summary>
	/// Various event handlers
	/// </summary>
	public enum AppStatusType{JobList, ServerList, Message};
	public delegate void GJobFinishEventHandler(string id, object[] result);
	public delegate void GJobFailedEventHandler(string id, System.Exception e);
	public delegate void GAppFinishEventHandler(int success, int fail);
	public delegate void GAppStatusEventHandler(string status, AppStatusType messageType);
	public delegate void GJobStatusEventHandler(Job.JobStatusType status, string id);
	public delegate void GJobErrorEventHandler(Exception e);
}
