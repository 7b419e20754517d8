// Stand-in for the dictionary server that the add-ins create with
// CreateObject("ExcelTMIP1.Application") and call late-bound: only the members they call, in the
// forms they call them (ByRef arguments are written back). It keeps three dictionaries in
// $HOME/.JB7Trans/, which the engine stand-in (stubs/JB7Trans) reads at each JSWordAppInitial
// (UTF-8 lines code<TAB>source<TAB>target; code = source digit then target digit, 1 Simplified
// Chinese, 2 Traditional Chinese, 5 Japanese):
//   tm_sc.dic (k = 0), tm_tc.dic (k = 1): translation-memory pairs, Japanese and Chinese; a pair
//     is the lines "5c ja zh" and "c5 zh ja" (c = 1 or 2).
//   user.dic: user-dictionary entries of four fields, in the order ExportUserDic and ImportUserDic
//     pass them: a Japanese word, its reading (a two-column export puts a part-of-speech word
//     here), the Simplified Chinese word, and a note (part of speech). The engine uses the words:
//     "51 ja zh reading note" (the engine ignores the extra columns) and "15 zh ja".
// An entry whose Japanese word is already there replaces it. Changes are written at
// ExitDicProcess. Records come in and go out through the WinForms clipboard. Where the real
// server asks its user (the dialog SetDlgTitle names; the column layout), DictionaryDialog asks;
// Cancel gives -1.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace ExcelTMIP1
{
    [ProgId("ExcelTMIP1.Application")]
    public class DictionaryServer
    {
        const int LastRecord = -99999;
        static readonly string[] Titles = { "翻訳メモリ辞書に書き出し", "翻訳メモリ辞書から読み込み", "ユーザ辞書に書き出し", "ユーザ辞書から読み込み" };
        static readonly string[] TMNames = { "翻訳メモリ辞書(簡体字)", "翻訳メモリ辞書(繁体字)" };

        string title;
        string path;                          // the open dictionary's file
        char chinese;                         // its Chinese digit: '1' or '2'
        List<string[]> records;               // the "5c" lines' fields after the code
        bool changed;
        readonly string[] pair = new string[2];   // TM export: the Japanese and Chinese cells read so far
        int next;                             // user-dictionary import: the next record

        static string Folder => Path.Combine(Environment.GetEnvironmentVariable("HOME") ?? ".", ".JB7Trans");

        public int SetDlgTitle(int kind)
        {
            if (kind < 0 || kind >= Titles.Length) return -1;
            title = Titles[kind];
            return 0;
        }

        // ---- translation memory: export ----

        public int SetTMDic(int k) => OpenTM(k) && Ask(TMNames[k] + "に書き出します。", false) != null ? 0 : -1;

        public int SetExpTMRng(int rows) => 0;

        /// <summary>Takes the copied cell: field 0 Japanese, 1 Simplified, 2 Traditional Chinese.
        /// Japanese holding Hangul is refused with -101, Chinese holding kana or Hangul with -201 / -301.</summary>
        public int GetRecStrFromCB(int field)
        {
            if (!Clipboard.ContainsText()) return -1001;
            string text = Clipboard.GetText().TrimEnd('\r', '\n');
            bool foreign = field == 0 ? text.Any(IsHangul) : text.Any(c => IsHangul(c) || IsKana(c));
            if (foreign) return -(field + 1) * 100 - 1;
            pair[field == 0 ? 0 : 1] = text;
            return 0;
        }

        /// <summary>Adds the pair read so far to dictionary 1 (Simplified) or 2 (Traditional): -401 / -402 otherwise.</summary>
        public int UpdateTMDic(int dict)
        {
            if (records == null || dict != chinese - '0' || pair[0] == null || pair[1] == null) return -400 - dict;
            Put(new[] { pair[0], pair[1] });
            pair[0] = pair[1] = null;
            return 0;
        }

        // ---- translation memory: import ----

        public int SetInpTMDic(int k) => OpenTM(k) && Ask(TMNames[k] + "から読み込みます。", false) != null ? 0 : -1;

        public int SetInpTMRng() => records?.Count ?? 0;

        /// <summary>Puts side 0 (Japanese) or 1 (Chinese) of record n on the clipboard; 1 for the last record.</summary>
        public int GetTMStrFC(int side, int n)
        {
            if (records == null || n < 1 || n > records.Count) return LastRecord;
            Clipboard.SetText(records[n - 1][side]);
            return n == records.Count ? 1 : 0;
        }

        public int ClipboardErase()
        {
            Clipboard.Clear();
            return 0;
        }

        // ---- user dictionary ----

        /// <summary>Asks the column layout: chineseFirst when the Chinese word's columns come first.</summary>
        public int SetExportUserDicRange(int rows, ref bool chineseFirst, ref bool traditional)
        {
            Open("user.dic", '1');
            bool? answer = Ask(rows + " 件をユーザ辞書に書き出します。", true);
            if (answer == null) return -1;
            chineseFirst = answer.Value;
            traditional = false;
            return 0;
        }

        public int ExportUserDic(string japanese, string reading, string chinese, string note)
        {
            if (string.IsNullOrEmpty(japanese) || string.IsNullOrEmpty(chinese)) return -1;
            Put(new[] { japanese, chinese, reading ?? "", note ?? "" });
            return 0;
        }

        /// <summary>Asks the column layout; count is the number of entries, traditional (the Chinese
        /// word's font) is always false: the user dictionary holds Simplified Chinese.</summary>
        public int SetImportUserDicRange(ref int count, ref bool chineseFirst, ref bool traditional)
        {
            Open("user.dic", '1');
            bool? answer = Ask(records.Count + " 件をユーザ辞書から読み込みます。", true);
            if (answer == null) return -1;
            count = records.Count;
            chineseFirst = answer.Value;
            traditional = false;
            next = 0;
            return 0;
        }

        /// <summary>The next entry (the callers pass n = -1: the next one).</summary>
        public int ImportUserDic(ref string japanese, ref string reading, ref string chinese, ref string note, int n = -1)
        {
            if (records == null || next >= records.Count) return LastRecord;
            var r = records[next++];
            japanese = r[0];
            chinese = r[1];
            reading = r.Length > 2 ? r[2] : "";
            note = r.Length > 3 ? r[3] : "";
            return 0;
        }

        public int ExitDicProcess()
        {
            if (changed)
            {
                Directory.CreateDirectory(Folder);
                File.WriteAllLines(path, records.SelectMany(r => new[] {
                    "5" + chinese + "\t" + string.Join("\t", r), chinese + "5\t" + r[1] + "\t" + r[0] }));
                changed = false;
            }
            return 0;
        }

        // ---- helpers ----

        bool OpenTM(int k)
        {
            if (k != 0 && k != 1) return false;
            Open(k == 0 ? "tm_sc.dic" : "tm_tc.dic", k == 0 ? '1' : '2');
            return true;
        }

        void Open(string file, char chineseDigit)
        {
            path = Path.Combine(Folder, file);
            chinese = chineseDigit;
            string code = "5" + chinese + "\t";
            records = File.Exists(path)
                ? File.ReadAllLines(path).Where(l => l.StartsWith(code)).Select(l => l.Substring(3).Split('\t'))
                      .Where(f => f.Length >= 2 && f[0].Length > 0 && f[1].Length > 0).ToList()
                : new List<string[]>();
            changed = false;
        }

        void Put(string[] record)
        {
            int i = records.FindIndex(r => r[0] == record[0]);
            if (i >= 0) records[i] = record; else records.Add(record);
            changed = true;
        }

        /// <summary>Shows the dialog SetDlgTitle named: null when it is cancelled, else whether the
        /// Chinese columns come first.</summary>
        bool? Ask(string message, bool layout)
        {
            using (var dialog = new DictionaryDialog(title, message, layout))
                return dialog.ShowDialog() == DialogResult.OK ? dialog.ChineseFirst.Checked : (bool?)null;
        }

        static bool IsKana(char c) => c >= '\u3041' && c <= '\u30FF' || c >= '\uFF66' && c <= '\uFF9F';
        static bool IsHangul(char c) => c >= '\uAC00' && c <= '\uD7A3';
    }
}
