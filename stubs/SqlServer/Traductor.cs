// The T-SQL that this project sends, put into PostgreSQL's dialect (with prelude.sql in the database)
using System.Text;
using System.Text.RegularExpressions;

static class Traductor
{
    const RegexOptions I = RegexOptions.IgnoreCase;

    public static string Traducir(string sql, Dictionary<string, string> valores)
    {
        sql = Variables(sql, valores);
        var declaradas = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        sql = Regex.Replace(sql, @"\bDECLARE\s+@\w+\s+\w+(\s*\([\d\s,]*\))?(\s*,\s*@\w+\s+\w+(\s*\([\d\s,]*\))?)*", "", I);
        // Unlike SQL Server, this inlines SET values as text: the last SET of a name replaces
        // every remaining use, even earlier ones.
        sql = Regex.Replace(sql, @"\bSET\s+@(\w+)\s*=\s*('(?:[^']|'')*'|[^\s;]+)", m => { declaradas["@" + m.Groups[1].Value] = m.Groups[2].Value; return ""; }, I);
        sql = Variables(sql, declaradas);
        return Convertir(sql);
    }

    // @nombre -> valor, fuera de las cadenas
    static string Variables(string sql, Dictionary<string, string> valores)
    {
        if (valores.Count == 0) return sql;
        var partes = Regex.Split(sql, "('(?:[^']|'')*')");
        for (int i = 0; i < partes.Length; i += 2)
            partes[i] = Regex.Replace(partes[i], @"@\w+", m => valores.TryGetValue(m.Value, out var v) ? v : m.Value);
        return string.Concat(partes);
    }

    // CONVERT(VARCHAR(n), x, 103) -> dd/mm/yyyy; CONVERT(DATETIME, x, 103) -> datetime103(x); otherwise CAST
    static string Convertir(string s)
    {
        var sb = new StringBuilder();
        int i = 0;
        while (i < s.Length)
        {
            if (s[i] == '\'')
            {
                int j = s.IndexOf('\'', i + 1);
                if (j < 0) j = s.Length;
                sb.Append(s, i, Math.Min(j + 1, s.Length) - i);
                i = j + 1;
                continue;
            }
            var m = Regex.Match(s.Substring(i), @"^CONVERT\s*\(", I);
            if (m.Success && (i == 0 || !char.IsLetterOrDigit(s[i - 1]) && s[i - 1] != '_'))
            {
                var args = new List<string>();
                int j = i + m.Length, depth = 0, inicio = j;
                for (; j < s.Length; j++)
                {
                    char c = s[j];
                    if (c == '\'') { j++; while (j < s.Length && s[j] != '\'') j++; }
                    else if (c == '(') depth++;
                    else if (c == ')' && depth-- == 0) break;
                    else if (c == ',' && depth == 0) { args.Add(s.Substring(inicio, j - inicio)); inicio = j + 1; }
                }
                args.Add(s.Substring(inicio, j - inicio));
                string tipo = args[0].Trim().ToUpperInvariant(), expr = Convertir(args[1]);
                if (args.Count == 3 && args[2].Trim() == "103")
                    sb.Append(tipo.StartsWith("DATETIME") ? "datetime103(" + expr + ")" : "to_char((" + expr + ")::timestamp, 'DD/MM/YYYY')");
                else
                    sb.Append("CAST(" + expr + " AS " + tipo + ")");
                i = j + 1;
                continue;
            }
            sb.Append(s[i]);
            i++;
        }
        return sb.ToString();
    }
}
