/*
 * Holds a telemetry batch: a client id, a user id and an array of named events, each with string
 * parameters. The Clone methods copy the event array and each parameter dictionary, so changing a
 * copy's entries leaves the original unchanged.
 */
using System.Collections.Generic;

namespace RallaFen
{
	public class GrTelemetryEvent
	{
		public string Name { get; set; }

		public Dictionary<string, string> Params { get; set; }

		/// <summary>
		/// The copy always has a non-null Params, even when the source's is null.
		/// </summary>
		public GrTelemetryEvent Clone()
		{
			GrTelemetryEvent evt = new GrTelemetryEvent() { Name = this.Name, Params = new Dictionary<string, string>() };
			if (this.Params != null)
			{
				foreach (KeyValuePair<string, string> kvp in this.Params)
				{
					evt.Params[kvp.Key] = kvp.Value;
				}
			}
			return evt;
		}
	}

	public class GrTelemetryEvents
	{
		public string Client_Id { get; set; }

		public string User_Id { get; set; }

		public GrTelemetryEvent[] Events { get; set; }

		public GrTelemetryEvents Clone()
		{
			GrTelemetryEvents events = new GrTelemetryEvents() { Client_Id = this.Client_Id, User_Id = this.User_Id, Events = null };
			if (this.Events != null)
			{
				events.Events = new GrTelemetryEvent[this.Events.Length];
				for (int i=0;i<this.Events.Length;i++)
				{
					// Every element of Events must be non-null, since each one is cloned.
					events.Events[i] = this.Events[i].Clone();
				}
			}

			return events;
		}
	}
}
