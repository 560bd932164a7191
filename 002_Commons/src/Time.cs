using System;

/// <summary>
/// Stellt eine Uhrzeit im 24-Stunden-Format dar, ohne ein konkretes Datum zu referenzieren.
/// </summary>
public class Time : IComparable<Time>, IEquatable<Time>
{
	private int _hour;
	private int _minute;

	/// <summary>
	/// Wird ausgelöst, wenn die Stunden- und/oder Minutenangabe geändert wird.
	/// </summary>
	public event EventHandler TimeChanged;

	/// <summary>
	/// Erstellt eine neue Instanz der <see cref="Time"/>-Klasse mit der angegebenen Stunden- und Minutenangabe.
	/// </summary>
	/// <param name="hour">Die Stunde (zwischen 0 und 23).</param>
	/// <param name="minute">Die Minute (zwischen 0 und 59).</param>
	/// <exception cref="ArgumentOutOfRangeException">
	/// Der Parameter <paramref name="hour" /> liegt außerhalb des zulässigen Wertebereichs (zwischen 0 und 23). -oder-
	/// Der Parameter <paramref name="minute" /> liegt außerhalb des zuläsigen Wertebereichs (zwischen 0 und 59).
	/// </exception>
	public Time(int hour, int minute)
	{
		// Hour is set before Minute. A new instance has no subscribers yet, so construction raises
		// no event, and an invalid hour throws before the minute is checked.
		Hour = hour;
		Minute = minute;
	}

	/// <summary>
	/// Ruft die Stunde ab oder legt diese fest.
	/// </summary>
	/// <exception cref="ArgumentOutOfRangeException">Die Stunde ist außerhalb des zulässigen Wertebereichs
	/// (zwischen 0 und 23).</exception>
	/// <see cref="Minute"/>
	public int Hour
	{
		get { return _hour; }
		set
		{
			if (value < 0 || value > 23)
			{
				throw new ArgumentOutOfRangeException("Hour", "Die Stundenangabe muss zwischen 0 und 23 liegen.");
			}

			// Assigning the current value again raises no event.
			if (value != Hour)
			{
				// The event is raised before _hour is assigned, so OldTime is this same instance,
				// still holding the previous hour, while NewTime is a separate instance with the
				// new hour. An exception thrown by a handler leaves the hour unchanged.
				TimeChanged?.Invoke(this, new TimeChangedEventArgs(this, new Time(value, Minute)));
			}

			_hour = value;
		}
	}

	/// <summary>
	/// Ruft die Minute ab oder legt diese fest.
	/// </summary>
	/// <exception cref="ArgumentOutOfRangeException">Die Minute ist außerhalb des zulässigen Wertebereichs
	/// (zwischen 0 und 59).</exception>
	/// <see cref="Hour"/>
	public int Minute
	{
		get { return _minute; }
		set
		{
			if (value < 0 || value > 59)
			{
				throw new ArgumentOutOfRangeException("Minute", "Die Minutenangabe muss zwischen 0 und 59 liegen.");
			}

			if (value != Minute)
			{
				// Raised before _minute is assigned, so handlers reading this instance still see
				// the old minute. An exception thrown by a handler leaves the minute unchanged.
				TimeChanged?.Invoke(this, new TimeChangedEventArgs(this, new Time(Hour, value)));
			}

			_minute = value;
		}
	}

	/// <summary>
	/// Ermittelt, ob das erste Objekt vergleichsweise vor dem zweiten Objekt liegt.
	/// </summary>
	/// <param name="first">Das erste zu vergleichende Objekt.</param>
	/// <param name="second">Das zweite zu vergleichende Objekt.</param>
	/// <returns>Gibt <c>true</c> zurück, wenn das erste Objekt vor dem zweiten Objekt liegt, ansonsten
	/// <c>false</c>.</returns>
	public static bool operator <(Time first, Time second)
	{
		return first.CompareTo(second) < 0;
	}

	/// <summary>
	/// Ermittelt, ob das erste Objekt vergleichsweise nach dem zweiten Objekt liegt.
	/// </summary>
	/// <param name="first">Das erste zu vergleichende Objekt.</param>
	/// <param name="second">Das zweite zu vergleichende Objekt.</param>
	/// <returns>Gibt <c>true</c> zurück, wenn das erste Objekt nach dem zweiten Objekt liegt, ansonsten
	/// <c>false</c>.</returns>
	public static bool operator >(Time first, Time second)
	{
		return first.CompareTo(second) > 0;
	}

	/// <summary>
	/// Ermittelt, ob zwei Objekt identisch sind.
	/// </summary>
	/// <param name="first">Das erste zu vergleichende Objekt.</param>
	/// <param name="second">Das zweite zu vergleichende Objekt.</param>
	/// <returns>Gibt <c>true</c> zurück, wenn beide Objekt identisch sind, ansonsten <c>false</c>.</returns>
	public static bool operator ==(Time first, Time second)
	{
		// Equality here goes through CompareTo, so it matches Equals for any two non-null
		// instances. Two nulls are equal, and null never equals an instance.
		return ReferenceEquals(first, null) ? ReferenceEquals(second, null) : first.CompareTo(second) == 0;
	}

	/// <summary>
	/// Ermittelt, ob zwei Objekt nicht identisch sind.
	/// </summary>
	/// <param name="first">Das erste zu vergleichende Objekt.</param>
	/// <param name="second">Das zweite zu vergleichende Objekt.</param>
	/// <returns>Gibt <c>true</c> zurück, wenn beide Objekt nicht identisch sind, ansonsten <c>false</c>.</returns>
	public static bool operator !=(Time first, Time second)
	{
		return ReferenceEquals(first, null) ? !ReferenceEquals(second, null) : first.CompareTo(second) != 0;
	}

	/// <summary>
	/// Ermittelt, ob das erste Objekt vergleichsweise vor oder identisch mit dem zweiten Objekt liegen.
	/// </summary>
	/// <param name="first">Das erste zu vergleichende Objekt.</param>
	/// <param name="second">Das zweite zu vergleichende Objekt.</param>
	/// <returns>Gibt <c>true</c> zurück, wenn das erste Objekt vor oder identisch mit dem zweiten Objekt liegt,
	/// ansonsten <c>false</c>.</returns>
	public static bool operator <=(Time first, Time second)
	{
		return first.CompareTo(second) <= 0;
	}

	/// <summary>
	/// Ermittelt, ob das erste Objekt vergleichsweise nach oder identisch mit dem zweiten Objekt liegen.
	/// </summary>
	/// <param name="first">Das erste zu vergleichende Objekt.</param>
	/// <param name="second">Das zweite zu vergleichende Objekt.</param>
	/// <returns>Gibt <c>true</c> zurück, wenn das erste Objekt nach oder identisch mit dem zweiten Objekt liegt,
	/// ansonsten <c>false</c>.</returns>
	public static bool operator >=(Time first, Time second)
	{
		return first.CompareTo(second) >= 0;
	}

    /// <summary>
    /// Berechnet eine neue Zeit, die aus der Zeit besteht, die um die angegebene Anzahl an Minuten nach der
    /// aktuellen Zeit liegt.
    /// </summary>
    /// <param name="minutesToAdd">Die Anzahl an Minuten, die hinzugefügt werden sollen (darf negativ sein, um
    /// eine Subtraktion vorzunehmen).</param>
    /// <returns>Liefert die neu berechnete Instanz der <see cref="Time"/>-Klasse.</returns>
    /// <exception cref="InvalidOperationException">Die Anzahl an Minuten, die hinzugefügt werden sollen überschreitet
    /// die zulässigen Wertebereiche der Uhrzeit.</exception>
    /// <see cref="SubtractMinutes"/>
    /// <example>
    /// <code>
    /// Time morning = new Time(7, 36);
    /// Time newTime = morning.AddMinutes(322);
    /// Console.WriteLine(newTime);
    /// </code>
    /// </example>
    public Time AddMinutes(int minutesToAdd)
    {
        // The result is anchored to the first day of DateTime's range, so any result past midnight
        // rolls into day two and is rejected below. For example, 7:36 plus 322 minutes gives 778
        // minutes, which is 12:58. A negative count is a subtraction, which SubtractMinutes anchors
        // to the last day so that a result before midnight is rejected there too.
        if (minutesToAdd < 0)
        {
            return SubtractMinutes(-minutesToAdd);
        }

        DateTime time = new DateTime(1, 1, 1, this.Hour, this.Minute, 0).AddMinutes(minutesToAdd);
        if (time.Year > 1 || time.Month > 1 || time.Day > 1)
        {
            throw new InvalidOperationException("Zu viele Minuten angegeben, um noch in die Zeitangabe zu passen.");
        }

        return new Time(time.Hour, time.Minute);
    }

    /// <summary>
    /// Vergleicht diesen Zeitwert mit einem zweiten Zeitwert und gibt eine ganze Zahl zurück, die angibt, ob dieser
    /// dem angegebenen Zeitwert in der Sortierreihenfolge vorangeht, folgt oder auf gleicher Position rangiert.
    /// </summary>
    /// <param name="other">Der zu vergleichende Zeitwert.</param>
    /// <returns>Ein vorzeichenbehafteter Wert, der die relative Reihenfolge der verglichenen Zeitwerten angibt:
    /// <list type="bullet">
    ///   <item><description>
    ///     Kleiner 0: Dieser Wert ist kleiner als <paramref name="other" />, liegt also vor diesem.
    ///   </description></item>
    ///   <item><description>
    ///     0: Dieser Wert liegt an gleicher Position in der Sortierreihenfolge wie der Parameter
    ///     <paramref name="other" />.
    ///   </description></item>
    ///   <item><description>
    ///     Größer 0: Dieser Wert ist größer als <paramref name="other" />, liegt also hinter diesem.
    ///   </description></item>
    /// </list>
    /// </returns>
    public int CompareTo(Time other)
    {
        // Any instance follows null. The hour decides first and the minute only breaks ties. The
        // only results are -1, 0 and 1.
        if (ReferenceEquals(other, null))
        {
            return 1;
        }

        if (this.Hour < other.Hour)
        {
            return -1;
        }

        if (this.Hour == other.Hour && this.Minute < other.Minute)
        {
            return -1;
        }

        if (this.Hour == other.Hour && this.Minute == other.Minute)
        {
            return 0;
        }

        return 1;
    }

    /// <summary>
    /// Berechnet die Differenz in Minuten von diesem Zeitwert zum angegebenen Zeitwert.
    /// </summary>
    /// <param name="other">Der Zeitwert, zu dem die Differenz berechnet werden soll.</param>
    /// <returns>Die Differenz zwischen beiden Zeitwerten in Minuten.</returns>
    /// <example>
    /// <code>
    /// Time morning = new Time(7, 36);
    /// Time afternoon = new Time(14, 36);
    /// Console.WriteLine(morning.Difference(afternoon));
    /// </code>
    /// </example>
    public int Difference(Time other)
    {
        DateTime timeOne = new DateTime(1, 1, 1, this.Hour, this.Minute, 0);
        DateTime timeTwo = new DateTime(1, 1, 1, other.Hour, other.Minute, 0);
        // The result is other minus this, so it is signed and never wraps around midnight. For
        // 7:36 to 14:36 it returns 420, the reverse returns -420, and 23:00 to 1:00 returns -1320.
        // The cast is exact because both values are whole minutes.
        return (int) timeTwo.Subtract(timeOne).TotalMinutes;
    }

    /// <summary>
    /// Ermittelt, ob eine andere Instanz der <see cref="Time"/>-Klasse mit dieser identisch ist.
    /// </summary>
    /// <param name="other">Die zu vergleichende andere Instanz der <see cref="Time"/>-Klasse.</param>
    /// <returns>Gibt <c>true</c> zurück, wenn die beiden Instanzen identisch sind, ansonsten <c>false</c>.</returns>
    /// <example>
    /// <code>
    /// Time morning = new Time(7, 36);
    /// Time afternoon = new Time(14, 36);
    /// Console.WriteLine(morning.Equals(afternoon));
    /// </code>
    /// </example>
    public bool Equals(Time other)
    {
        return !ReferenceEquals(other, null) && this._hour == other._hour && this._minute == other._minute;
    }

    /// <summary>
    /// Ermittelt, ob eine andere Instanz der <see cref="Time"/>-Klasse mit dieser identisch ist.
    /// </summary>
    /// <param name="obj">Die zu vergleichende andere Instanz der <see cref="Time"/>-Klasse.</param>
    /// <returns>Gibt <c>true</c> zurück, wenn die beiden Instanzen identisch sind, ansonsten <c>false</c>.</returns>
    /// <example>
    /// <code>
    /// Time morning = new Time(7, 36);
    /// Time afternoon = new Time(14, 36);
    /// Console.WriteLine(morning.Equals((object) afternoon));
    /// </code>
    /// </example>
    public override bool Equals(object obj)
    {
        if (obj == null)
        {
            return false;
        }

        if ((object) this == obj)
        {
            return true;
        }

        // The exact type check means an instance of a derived class never equals a plain Time,
        // even with the same hour and minute.
        return obj.GetType() == GetType() && Equals((Time) obj);
    }

    /// <summary>
    /// Ermittelt den Hashcode für die aktuelle Instanz der <see cref="Time"/>-Klasse.
    /// </summary>
    /// <returns>Gibt einen Wert für den Hashcode der aktuellen Instanz der <see cref="Time"/>-Klasse zurück.</returns>
    public override int GetHashCode()
    {
        // This hash uses the same two fields that Equals compares, so equal times always hash
        // equally. The largest value is 23 * 397 = 9131 xor a minute below 64, so it cannot
        // overflow.
        return (this._hour * 397) ^ this._minute;
    }

    /// <summary>
    /// Berechnet eine neue Zeit, die aus der Zeit besteht, die um die angegebene Anzahl an Minuten vor
    /// der aktuellen Zeit liegt.
    /// </summary>
    /// <param name="minutesToSubtract">Die Anzahl an Minuten, die subtrahiert werden sollen (darf negativ sein,
    /// um eine Addition vorzunehmen)</param>
    /// <returns>Liefert die neu berechnete Instanz der <see cref="Time"/>-Klasse.</returns>
    /// <exception cref="InvalidOperationException">Die Anzahl an Minuten, die subtrahiert werden sollen
    /// überschreitet die zulässigen Wertebereiche der Uhrzeit.</exception>
    /// <see cref="AddMinutes"/>
    /// <example>
    /// <code>
    /// Time morning = new Time(7, 36);
    /// Time newTime = morning.SubtractMinutes(22);
    /// Console.WriteLine(newTime);
    /// </code>
    /// </example>
    public Time SubtractMinutes(int minutesToSubtract)
    {
        // The result is anchored to the last day of DateTime's range, so any result before
        // midnight falls on 30 December and is rejected below. For example, 7:36 minus 22 gives
        // 7:14, and 0:10 minus 11 gives 23:59 on the previous day, which throws.
        DateTime time = new DateTime(9999, 12, 31, this.Hour, this.Minute, 0).AddMinutes(-minutesToSubtract);
        if (time.Year < 9999 || time.Month < 12 || time.Day < 31)
        {
            throw new InvalidOperationException("Zu viele Minuten angegeben, um noch in die Zeitangabe zu passen.");
        }

        return new Time(time.Hour, time.Minute);
    }

    /// <summary>
    /// Gibt eine <see cref="string"/>-Repräsentation dieser Instanz zurück.
    /// </summary>
    /// <returns>Gibt eine <see cref="string"/>-Repräsentation the aktuellen Uhrzeit zurück.</returns>
    public override string ToString()
    {
        // D2 pads both parts to two digits, so 7:05 prints as "07:05".
        return String.Format("{0:D2}:{1:D2}", this.Hour, this.Minute);
    }

    /// <summary>
    /// Stellt die Argumente dar, die für das Hour- sowie das Minute-Ereginis einer <see cref="Time"/>-Instanz genutzt werden.
    /// </summary>
    public class TimeChangedEventArgs : EventArgs
    {
		/// <summary>
		/// Erstellt eine neue Instanz der TimeChangedEventArgs-Klasse.
		/// </summary>
		/// <param name="oldTime">Die alte Uhrzeit.</param>
		/// <param name="newTime">Die neue Uhrzeit.</param>
		public TimeChangedEventArgs(Time oldTime, Time newTime)
        {
            // OldTime is the sender itself and is mutated right after the event is raised, so it
            // only shows the old values during the handler call.
            NewTime = newTime;
            OldTime = oldTime;
        }

		/// <summary>
		/// Ruft die neue Uhrzeit ab.
		/// </summary>
		public Time NewTime { get; }

		/// <summary>
		/// Ruft die alte Uhrzeit ab.
		/// </summary>
		public Time OldTime { get; }
    }
}
