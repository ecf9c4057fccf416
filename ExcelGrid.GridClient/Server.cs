/*
 * Tracks one grid node's name, status, host and OS. findServer finds a node by trimmed name in a
 * list. extractInfo reads a space-separated key and value reply into the fields, and GridBusClient
 * uses both on each poll.
 */
using System;
using System.Collections;

namespace ExcelGrid.GridClient
{
	/// <summary>
	/// Container Loosely-based representation of a physical server/workstation/computing element
	/// making up the grid service.
	/// </summary>
	public class Server
	{
		public enum ServerStatusType{Busy, Down, Ready};
		public string Name; 
		public ServerStatusType Status;
		public string HostName;
		public string OS;
		public Server(string serverName)
		{
			this.Name = serverName;
			this.Status = ServerStatusType.Ready;
			this.HostName="";
		}
		public static Server findServer(string s, ArrayList servers)
		{
			foreach(object o in servers)
			{
				Server se = (Server)o;
				if (s.Trim().Equals(se.Name))
				{
					return se;
				}
			}
			return null;
		}
		public void extractInfo(string reply)
		{
			int i=0;
			/*
			 * Relevant info extracted from a reply of key/value pairs:
			node, status, host, load, user, os
			*/
			string[] keys;
			string k,v;
			keys = reply.Split(' ');
			// Words are read in pairs, key then value, and a last key with no value gets an empty
			// string. "node n1 status busy" sets Name to n1 and Status to Busy. An unknown status
			// word leaves Status as it was, Ready for a new server, and keys such as load and user
			// are ignored.
			for (i=0;i<keys.Length;i=i+2)
			{
				k = keys[i];
				v = (i+1 < keys.Length) ? keys[i+1] : "";
				switch (k.Trim().ToLower())
				{
					case "node":
						this.Name=v;
						break;
					case "status":
						switch(v.Trim().ToLower())
						{
							case "busy":
								this.Status = Server.ServerStatusType.Busy;
								break;
							case "down":
								this.Status = Server.ServerStatusType.Down;
								break;
							case "ready":
								this.Status=Server.ServerStatusType.Ready;
								break;
							default:
								break;
						}
						break;
					case "host":
						this.HostName=v;
						break;
					case "os":
						this.OS=v;
						break;
					default:
						break;
				}
			}

		}


		
	}
}
