// A stand-in for HTK's HVite, which no package registry serves. It reads the command line that
// Page.CallHVite builds (-T level, -S script, -H model file, -i output, -w network, dictionary,
// HMM list), scores every word of the network against each listed HTK parameter file by Viterbi
// alignment of its frames to the states of the word's HMMs (diagonal Gaussians made of the means
// and variances of the model file, transitions from its <TRANSP> matrices) and writes the best
// word of each file to the output as an HTK master label file. Nothing else of HVite is here.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace HVite
{
    internal class Hmm
    {
        public List<float[]> Means = new List<float[]>();
        public List<float[]> Variances = new List<float[]>();
        public double[,] Transitions;
    }

    internal static class Program
    {
        private static int Main(string[] args)
        {
            try
            {
                return Run(args);
            }
            catch (Exception e)
            {
                Console.Error.WriteLine("HVite: " + e.Message);
                return 1;
            }
        }

        private static int Run(string[] args)
        {
            int trace = 0;
            string script = null;
            string output = null;
            string network = null;
            List<string> modelFiles = new List<string>();
            List<string> rest = new List<string>();
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i].Length == 2 && args[i][0] == '-' && i + 1 < args.Length)
                {
                    string value = args[++i];
                    // Any other two-letter option, such as HVite's -t pruning threshold, -p word
                    // insertion penalty or -s grammar scale, consumes the next argument and is
                    // then ignored, so this stub never prunes, adds no insertion penalty and
                    // applies no grammar scale.
                    switch (args[i - 1][1])
                    {
                        case 'T': trace = int.Parse(value, CultureInfo.InvariantCulture); break;
                        case 'S': script = value; break;
                        case 'H': modelFiles.Add(value); break;
                        case 'i': output = value; break;
                        case 'w': network = value; break;
                    }
                }
                else
                {
                    rest.Add(args[i]);
                }
            }
            if (rest.Count < 2 || output == null)
            {
                Console.Error.WriteLine("USAGE: HVite [-T n] [-S script] -H mmf -i mlf [-w net] dictFile hmmList [testFiles...]");
                return 1;
            }

            Dictionary<string, Hmm> hmms = new Dictionary<string, Hmm>();
            foreach (string file in modelFiles)
            {
                ReadModels(LocalPath(file), hmms);
            }
            HashSet<string> listed = new HashSet<string>();
            foreach (string line in File.ReadAllLines(LocalPath(rest[1])))
            {
                if (line.Trim().Length > 0)
                {
                    listed.Add(line.Trim());
                }
            }
            // Dictionary: WORD [OUTSYM] model...; the first pronunciation of a word is used.
            Dictionary<string, string[]> prons = new Dictionary<string, string[]>();
            Dictionary<string, string> outSyms = new Dictionary<string, string>();
            List<string> words = new List<string>();
            foreach (string line in File.ReadAllLines(LocalPath(rest[0])))
            {
                List<string> fields = new List<string>(line.Split(new char[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries));
                // Later lines for a word that is already read are skipped, so only its first
                // pronunciation is ever scored, whereas HVite considers every pronunciation the
                // dictionary gives for a word.
                if (fields.Count < 2 || prons.ContainsKey(fields[0]))
                {
                    continue;
                }
                string word = fields[0];
                fields.RemoveAt(0);
                if (fields[0].StartsWith("["))
                {
                    outSyms[word] = fields[0].Trim('[', ']');
                    fields.RemoveAt(0);
                }
                prons[word] = fields.ToArray();
                words.Add(word);
            }
            // Network: every word node (W=...) other than !NULL is a candidate.
            if (network != null)
            {
                words = new List<string>();
                foreach (string token in File.ReadAllText(LocalPath(network)).Split(new char[] { ' ', '\t', '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    if (token.StartsWith("W=") && token != "W=!NULL" && !words.Contains(token.Substring(2)))
                    {
                        words.Add(token.Substring(2));
                    }
                }
            }

            List<string> files = new List<string>();
            if (script != null)
            {
                foreach (string line in File.ReadAllLines(LocalPath(script)))
                {
                    if (line.Trim().Length > 0)
                    {
                        files.Add(line.Trim().Trim('"'));
                    }
                }
            }
            files.AddRange(rest.GetRange(2, rest.Count - 2));

            StringBuilder mlf = new StringBuilder("#!MLF!#\n");
            foreach (string file in files)
            {
                int period;
                float[][] frames = ReadParameters(LocalPath(file), out period);
                string best = null;
                double bestScore = double.NegativeInfinity;
                // Each file gets exactly one label, the best single word of the network scored on
                // its own, where HVite can return a sequence of several words for a file.
                foreach (string word in words)
                {
                    string[] pron;
                    if (!prons.TryGetValue(word, out pron))
                    {
                        throw new Exception("word " + word + " of the network is not in the dictionary");
                    }
                    List<Hmm> models = new List<Hmm>();
                    foreach (string name in pron)
                    {
                        if (!listed.Contains(name) || !hmms.ContainsKey(name))
                        {
                            throw new Exception("HMM " + name + " is not in the HMM list or the model file");
                        }
                        models.Add(hmms[name]);
                    }
                    double score = Viterbi(frames, models);
                    if (best == null || score > bestScore)
                    {
                        best = word;
                        bestScore = score;
                    }
                }
                string label = outSyms.ContainsKey(best) ? outSyms[best] : best;
                mlf.Append("\"*/" + Path.GetFileNameWithoutExtension(LocalPath(file)) + ".rec\"\n");
                mlf.Append("0 " + ((long)frames.Length * period).ToString(CultureInfo.InvariantCulture) + " " + label + " "
                    + bestScore.ToString("F6", CultureInfo.InvariantCulture) + "\n.\n");
                if (trace > 0)
                {
                    Console.WriteLine("File: " + file);
                    Console.WriteLine(label + "  ==  [" + frames.Length + " frames] " + bestScore.ToString("F4", CultureInfo.InvariantCulture));
                }
            }
            File.WriteAllText(LocalPath(output), mlf.ToString());
            return 0;
        }

        /// <summary>
        /// Best log likelihood of the frames over the emitting states of the models in sequence.
        /// Each model's transitions come from its matrix (state 1 is the entry and state N the exit,
        /// neither emitting); leaving a model goes straight into the next one. Without any path
        /// through all states the frames are scored against their nearest states in any order,
        /// far below every aligned score.
        /// </summary>
        private static double Viterbi(float[][] frames, List<Hmm> models)
        {
            List<float[]> means = new List<float[]>();
            List<float[]> variances = new List<float[]>();
            List<int> owner = new List<int>();
            List<int> local = new List<int>();
            for (int m = 0; m < models.Count; m++)
            {
                for (int s = 0; s < models[m].Means.Count; s++)
                {
                    means.Add(models[m].Means[s]);
                    variances.Add(models[m].Variances[s]);
                    owner.Add(m);
                    local.Add(s + 1);
                }
            }
            int states = means.Count;
            double[] score = new double[states];
            for (int s = 0; s < states; s++)
            {
                score[s] = double.NegativeInfinity;
            }
            for (int t = 0; t < frames.Length; t++)
            {
                double[] next = new double[states];
                for (int j = 0; j < states; j++)
                {
                    double best = double.NegativeInfinity;
                    if (t == 0)
                    {
                        best = Enter(models, owner[j], local[j]);
                    }
                    else
                    {
                        // Only moves to the same or a later state are scored (i <= j), while HTK's
                        // Viterbi follows any transition with nonzero probability in the matrix,
                        // including backward ones.
                        for (int i = 0; i <= j; i++)
                        {
                            if (!double.IsNegativeInfinity(score[i]))
                            {
                                best = Math.Max(best, score[i] + Step(models, owner, local, i, j));
                            }
                        }
                    }
                    next[j] = double.IsNegativeInfinity(best) ? best : best + LogGaussian(frames[t], means[j], variances[j]);
                }
                score = next;
            }
            double result = double.NegativeInfinity;
            for (int s = 0; s < states && frames.Length > 0; s++)
            {
                if (owner[s] == models.Count - 1)
                {
                    Hmm last = models[owner[s]];
                    result = Math.Max(result, score[s] + Log(last.Transitions[local[s], last.Means.Count + 1]));
                }
            }
            if (double.IsNegativeInfinity(result))
            {
                // Where HVite reports that no token reached the end of the network and gives no
                // result for that file, this stub still writes a label, scored about -1e12 plus
                // each frame's nearest-state log likelihood.
                result = -1e12;
                foreach (float[] frame in frames)
                {
                    double nearest = double.NegativeInfinity;
                    for (int s = 0; s < states; s++)
                    {
                        nearest = Math.Max(nearest, LogGaussian(frame, means[s], variances[s]));
                    }
                    result += nearest;
                }
            }
            return result;
        }

        private static double Enter(List<Hmm> models, int model, int state)
        {
            return model == 0 ? Log(models[0].Transitions[0, state]) : double.NegativeInfinity;
        }

        private static double Step(List<Hmm> models, List<int> owner, List<int> local, int from, int to)
        {
            Hmm source = models[owner[from]];
            if (owner[from] == owner[to])
            {
                return Log(source.Transitions[local[from], local[to]]);
            }
            if (owner[to] == owner[from] + 1)
            {
                // Models are joined only from the exit of one straight into the next, and the
                // first frame can enter only the first model, so HTK's entry-to-exit (tee)
                // transition that skips a whole model is never taken here.
                return Log(source.Transitions[local[from], source.Means.Count + 1]) + Log(models[owner[to]].Transitions[0, local[to]]);
            }
            return double.NegativeInfinity;
        }

        private static double Log(double p)
        {
            return p > 0 ? Math.Log(p) : double.NegativeInfinity;
        }

        private static double LogGaussian(float[] x, float[] mean, float[] variance)
        {
            double sum = 0;
            for (int k = 0; k < mean.Length; k++)
            {
                double d = x[k] - mean[k];
                sum += Math.Log(2 * Math.PI * variance[k]) + (d * d / variance[k]);
            }
            return -0.5 * sum;
        }

        /// <summary>
        /// HTK parameter file: big-endian nSamples, sampPeriod, sampSize, parmKind, then the
        /// samples as big-endian floats (sampSize / 4 per sample).
        /// </summary>
        private static float[][] ReadParameters(string path, out int period)
        {
            byte[] data = File.ReadAllBytes(path);
            int count = BigEndian(data, 0, 4);
            period = BigEndian(data, 4, 4);
            int size = BigEndian(data, 8, 2) / 4;
            float[][] frames = new float[count][];
            for (int t = 0; t < count; t++)
            {
                frames[t] = new float[size];
                for (int k = 0; k < size; k++)
                {
                    byte[] value = new byte[4];
                    Array.Copy(data, 12 + ((t * size) + k) * 4, value, 0, 4);
                    if (BitConverter.IsLittleEndian)
                    {
                        Array.Reverse(value);
                    }
                    frames[t][k] = BitConverter.ToSingle(value, 0);
                }
            }
            return frames;
        }

        private static int BigEndian(byte[] data, int offset, int length)
        {
            int value = 0;
            for (int i = 0; i < length; i++)
            {
                value = (value << 8) | data[offset + i];
            }
            return value;
        }

        /// <summary>
        /// Reads the HMMs (~h) of an HTK text model file with their <MEAN>, <VARIANCE> and
        /// <TRANSP>; ~v and ~t macros may stand for variances and matrices.
        /// </summary>
        private static void ReadModels(string path, Dictionary<string, Hmm> hmms)
        {
            string[] tokens = File.ReadAllText(path).Split(new char[] { ' ', '\t', '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);
            Dictionary<string, float[]> varMacros = new Dictionary<string, float[]>();
            Dictionary<string, double[,]> transMacros = new Dictionary<string, double[,]>();
            Hmm hmm = null;
            string macro = null;
            int state = -1;
            for (int i = 0; i < tokens.Length; i++)
            {
                string token = tokens[i].ToUpperInvariant();
                if (token == "~H")
                {
                    hmm = new Hmm();
                    hmms[tokens[++i].Trim('"')] = hmm;
                    state = -1;
                }
                else if (token == "~V" || token == "~T")
                {
                    string name = tokens[++i].Trim('"');
                    if (hmm == null)
                    {
                        macro = name;
                    }
                    else if (token == "~V")
                    {
                        SetVariance(hmm, state, varMacros[name]);
                    }
                    else
                    {
                        hmm.Transitions = transMacros[name];
                    }
                }
                else if (token == "<STATE>")
                {
                    state = int.Parse(tokens[++i], CultureInfo.InvariantCulture) - 2;
                }
                else if (token == "<MEAN>" || token == "<VARIANCE>")
                {
                    int n = int.Parse(tokens[++i], CultureInfo.InvariantCulture);
                    float[] vector = new float[n];
                    for (int k = 0; k < n; k++)
                    {
                        vector[k] = float.Parse(tokens[++i], CultureInfo.InvariantCulture);
                    }
                    if (hmm == null)
                    {
                        varMacros[macro] = vector;
                    }
                    else if (token == "<MEAN>")
                    {
                        while (hmm.Means.Count <= state)
                        {
                            hmm.Means.Add(null);
                            hmm.Variances.Add(null);
                        }
                        hmm.Means[state] = vector;
                    }
                    else
                    {
                        SetVariance(hmm, state, vector);
                    }
                }
                else if (token == "<TRANSP>")
                {
                    int n = int.Parse(tokens[++i], CultureInfo.InvariantCulture);
                    double[,] matrix = new double[n, n];
                    for (int r = 0; r < n; r++)
                    {
                        for (int c = 0; c < n; c++)
                        {
                            matrix[r, c] = double.Parse(tokens[++i], CultureInfo.InvariantCulture);
                        }
                    }
                    if (hmm == null)
                    {
                        transMacros[macro] = matrix;
                    }
                    else
                    {
                        hmm.Transitions = matrix;
                    }
                }
                else if (token == "<ENDHMM>")
                {
                    for (int s = 0; s < hmm.Means.Count; s++)
                    {
                        if (hmm.Variances[s] == null)
                        {
                            hmm.Variances[s] = new float[hmm.Means[s].Length];
                            for (int k = 0; k < hmm.Means[s].Length; k++)
                            {
                                hmm.Variances[s][k] = 1f;
                            }
                        }
                    }
                    hmm = null;
                }
            }
        }

        private static void SetVariance(Hmm hmm, int state, float[] vector)
        {
            while (hmm.Variances.Count <= state)
            {
                hmm.Means.Add(null);
                hmm.Variances.Add(null);
            }
            hmm.Variances[state] = vector;
        }

        /// <summary>
        /// Backslashes of the caller's Windows-style paths become the local separator.
        /// </summary>
        private static string LocalPath(string path)
        {
            return Path.DirectorySeparatorChar == '/' ? path.Replace('\\', '/') : path;
        }
    }
}
