using hi2txt.wellano.common.utils;
using hi2txt.java.lang;
using hi2txt.langx.io;
using hi2txt.langx.util;

using System;
using System.Collections.Generic;
using System.IO;


namespace hi2txt.wellano.hi2txt.model
{
	/// <summary>
	/// Reader for the hiscore.dat format: game lines end with ':' and the location lines that
	/// follow them belong to all preceding game names.
	/// </summary>
	public class Hiscoredat
	{

		/**
		 * Read the entry in the file, by game
		 * @param datfile
		 * @return
		 * @throws IOException
		 */
		public static IList<HiscoredatEntry> read(FileInfo datfile)
		{
			return read(datfile, null);
		}

		/**
		 * Read the entry in the file, by game
		 * @param datfile
		 * @param gameRestriction
		 * @return
		 * @throws IOException
		 */
		public static IList<HiscoredatEntry> read(FileInfo datfile,String gameRestriction)
		{
			return read(datfile, false, gameRestriction);
		}

		/**
		 * Read the entry in the file, by game
		 * @param datfile
		 * @param validate
		 * @return
		 * @throws IOException
		 */
		public static IList<HiscoredatEntry> read(FileInfo datfile, bool validate)
		{
			return read(datfile, validate, null);
		}

		/**
		 * Read the entry in the file, by game
		 * @param datfile
		 * @param validate
		 * @param gameRestriction
		 * @return
		 * @throws IOException
		 */
		public static IList<HiscoredatEntry> read(FileInfo datfile, bool validate, String gameRestriction)
		{
			IList<HiscoredatEntry> occurrences = new List<HiscoredatEntry>();
			// The reader is closed only at the normal end; an exception while reading leaves the
			// file open.
			FileStream fileInputStream = new FileStream(datfile.FullName, FileMode.Open, FileAccess.Read);
			StreamReader reader = new StreamReader(fileInputStream);
			String strLine;
			HiscoredatEntry occurrence = new HiscoredatEntry();
			while ((strLine = reader.ReadLine()) != null)
			{
				if (!isComment(strLine)){
					strLine = cleanLine(strLine);
					if (isGame(strLine)) {
						String game = cleanGame(strLine);
						// A game line after location lines closes the current entry; consecutive
						// game lines accumulate as clones of one entry.
						if (occurrence.hasLocation() && occurrence.hasGame()) {	
							if (gameRestriction == null || occurrence.hasGame(gameRestriction)) {
								ListX.add(occurrences, occurrence);
								if (gameRestriction != null) {
									// With a restriction, reading stops at the first matching
									// entry, which is not added again after the loop.
									occurrence = new HiscoredatEntry();
									break;
								}
							}
							// A non-matching entry is discarded, but only once it has both games
							// and a location; otherwise the new game joins it.
							occurrence = new HiscoredatEntry();
						}
						// A game already stored in an earlier entry is skipped, so the first
						// definition wins; a duplicate within the current entry is caught by
						// addGame instead.
						if (!containsGame(occurrences, game)) {
							occurrence.addGame(game);
						} else {
							if (validate) {
								ConsoleX.WriteLine("WARNING: hiscore.dat: duplicated entry = '" + game + "'");
							}
						}
					} else if (isLocation(strLine)) {
						occurrence.addLocationLine(strLine);
						if (validate) {
							if (!HiscoredatLocation.validate(strLine)) {
								ConsoleX.WriteLine("WARNING: hiscore.dat: wrong location syntax = '" + strLine + "'");
							}
						}
					}
				}
			}
			
			// The last entry has no following game line to close it, so it is added here.
			if (occurrence.hasLocation()) {
				if (gameRestriction == null || occurrence.hasGame(gameRestriction)) {
					ListX.add(occurrences, occurrence);
				}
			}
			//Close the input stream
			reader.Close();
			return occurrences;
		}

		private static bool isGame(String line)
		{
            // A game line is anything with no colon before a single trailing colon, e.g.
            // "pacman,puckman:".
            return StringUtil.matches(line, "^[^:]*:$");
		}

		private static bool isLocation(String line)
		{
            // A location line starts with one or two hex digits or '@', followed by a colon.
            return StringUtil.matches(line, "^[0-9a-fA-F][0-9a-fA-F]?:.*")
                || StringUtil.matches(line, "^@:.*");
		}
		
		private static bool isComment(String line)
		{
			return StringUtil.startsWith(StringUtil.trim(line), ";");
		}
		
		private static String cleanLine(String line)
		{
			// Strips a trailing ';' comment as well as surrounding blanks.
			return StringUtil.trim(StringUtil.replaceFirst(StringUtil.trim(line), ";.*$", ""));
		}
		
		private static String cleanGame(String line)
		{
			//remove "," and ":" at the end, replace remaining "," by "_"
			return StringUtil.replaceAll(
						StringUtil.substring(line, 0, StringUtil.length(line)-1), 
						",","_");
		}

		/// <summary>
		/// Linear scan over every game of every entry, so reading is quadratic in the number of
		/// games.
		/// </summary>
		public static bool containsGame(IList<HiscoredatEntry> entries,String newGame)
		{
			foreach (HiscoredatEntry entry in entries)
			{
				foreach (String game in entry.getGames())
				{
					if (StringFactory.equalsS(game, newGame))
					{
						return true;
					}
				}
			}
			return false;
		}


		/**
		 * The total number of games known in the hiscore.dat file
		 * @param hiscoredat
		 * @return
		 */
		public static int getGamesNumber(IList<HiscoredatEntry> hiscoredat)
		{
			int result = 0;
			foreach (HiscoredatEntry entry in hiscoredat)
			{
				result += entry.getGames().Count;
			}
			return result;
		}

		/**
		 * The total number of hiscore "families" known in the hiscore.dat file
		 * @param hiscoredat
		 * @return
		 */
		public static int getFamilyNumber(IList<HiscoredatEntry> hiscoredat)
		{
			return hiscoredat.Count;
		}

		/**
		 * Get the saving location and logic for a given game
		 * @param hiscoredat
		 * @param game
		 * @return
		 */
		public static String getLocation(IList<HiscoredatEntry> hiscoredat, String game)
		{
			// The first entry listing the game wins; null when no entry has it.
			foreach (HiscoredatEntry entry in hiscoredat)
			{
				if (entry.hasGame(game))
				{
					return entry.getLocation();
				}
			}
			return null;
		}

        /**
		 * Get the clones (a.k.a. games sharing the same location and logic) for a given game
		 * @param hiscoredat
		 * @param game
		 * @return
		 */
        public static IList<string> getClones(IList<HiscoredatEntry> hiscoredat, string game)
        {
            foreach (HiscoredatEntry entry in hiscoredat)
            {
                if (entry.hasGame(game))
                {
                    return entry.getGames();
                }
            }
            // Unknown game gives an empty list rather than null.
            return new List<string>();
        }

    }

}
