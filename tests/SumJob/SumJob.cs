// The tests' job: writes the sum of its arguments to out.txt and to standard output. A value that
// is not a number makes it fail with exit code 1.
using System;
using System.Globalization;
using System.IO;

class SumJob
{
	static int Main(string[] args)
	{
		double sum = 0, value;
		foreach (string a in args)
		{
			if (!double.TryParse(a, NumberStyles.Float, CultureInfo.InvariantCulture, out value)) return 1;
			sum += value;
		}
		File.WriteAllText("out.txt", sum.ToString(CultureInfo.InvariantCulture));
		Console.WriteLine(sum.ToString(CultureInfo.InvariantCulture));
		return 0;
	}
}
