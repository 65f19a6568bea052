/*
 * Collects the game names of one hiscore.dat block together with its location lines, which are
 * normalised before being handed to a HiscoredatLocation.
 */
using hi2txt.java.lang;
using hi2txt.langx.util;

using System;
using System.Collections.Generic;



namespace hi2txt.wellano.hi2txt.model
{

	public class HiscoredatEntry
	{
		private IList<string> games=new List<string>();
		private HiscoredatLocation location;
		
		/**
		 * Add a line to the location
		 * @param line
		 */
		public void addLocationLine(String line)
		{
			if (location == null) {
				location = new HiscoredatLocation();
			}
			// Strips the one- or two-hex-digit prefix, or for '@' lines the prefix plus its first
			// two comma fields, then turns commas into colons, trims and lowercases, so
			// '0A:1234,5,6' becomes '1234:5:6'.
			line = StringUtil.replaceFirst(line, "^[0-9a-fA-F][0-9a-fA-F]?:","");
			line = StringUtil.replaceFirst(line, "^@:[^,]+,[^,]+,","");
			line = StringUtil.toLowerCase(StringUtil.trim(StringUtil.replaceAll(line, ",", ":")));
			location.add(line);
		}
		
		/**
		 * Define the location
		 * @param location
		 */
		public void addLocation(HiscoredatLocation location)
		{
			this.location = location;
		}
		
		/**
		 * Add a game
		 * @param game
		 */
		public void addGame(String game)
		{
			// Duplicates are dropped, so the list keeps first-seen order without repeats.
			if (!games.Contains(game)) {
				games.Add(game);
			}
		}
		
		public IList<string> getGames()
		{
			return games;
		}
		
		public bool hasLocation()
		{
			return location!=null && location.hasLine();
		}
		
		public bool hasGame(String game)
		{
			return games.Contains(game);
		}

		public bool hasGame()
		{
			return ListX.size(games) > 0;
		}
		
		public String getLocation()
		{
			if (location == null) {
				return "";
			}
			return location.get();
		}
	}

}
