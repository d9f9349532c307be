/*
 * Bundles four hashtables and a string array; the empty constructor leaves every field null.
 */
using System.Collections;

	public class Prerequisite
	{
		public Hashtable Code;
		public Hashtable IdDescription;
		public Hashtable Verif;
		public Hashtable Elim;
		public string[] ParentSupport;
		public Prerequisite()
		{
		}
	}
