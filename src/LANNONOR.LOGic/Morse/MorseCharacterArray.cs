using System;

namespace LANNONOR.LOGic.Morse
{
    /// <summary>
    /// Each character's Morse, indexed by its byte: "." a dit, "-" a dah, with a "," between
    /// elements for the gap between them (CWKeyboard keys the dits and dahs and waits an
    /// inter-element gap on anything else). Lower case letters are sent as upper case; a byte
    /// with no Morse gives "".
    /// </summary>
    public class MorseCharacterArray
    {
        private static readonly string[] table =
        {
            "A.-", "B-...", "C-.-.", "D-..", "E.", "F..-.", "G--.", "H....", "I..", "J.---",
            "K-.-", "L.-..", "M--", "N-.", "O---", "P.--.", "Q--.-", "R.-.", "S...", "T-",
            "U..-", "V...-", "W.--", "X-..-", "Y-.--", "Z--..",
            "0-----", "1.----", "2..---", "3...--", "4....-", "5.....", "6-....", "7--...", "8---..", "9----.",
            "..-.-.-", ",--..--", "?..--..", "'.----.", "!-.-.--", "/-..-.", "(-.--.", ")-.--.-",
            "&.-...", ":---...", ";-.-.-.", "=-...-", "+.-.-.", "--....-", "_..--.-", "\".-..-.",
            "$...-..-", "@.--.-."
        };

        private readonly string[] patterns = new string[256];

        public MorseCharacterArray()
        {
            for (int i = 0; i < patterns.Length; i++) patterns[i] = "";
            foreach (string entry in table)
            {
                string pattern = string.Join(",", entry.Substring(1).ToCharArray());
                patterns[entry[0]] = pattern;
                patterns[char.ToLowerInvariant(entry[0])] = pattern;
            }
        }

        public string this[byte character]
        {
            get { return patterns[character]; }
        }
    }
}
