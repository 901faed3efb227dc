Namespace Compilation.Bacnet

	''' <summary>
	''' This enumeration allows to get the value of the WEATHER.
	''' </summary>
	''' <remarks>The value of the members represents the type of BacnetObject used for the WEATHER instruction.</remarks>
	Public Enum BacnetWeatherType

		''' <summary>
		''' Weather Data Last Update Year (1900 + value).
		''' </summary>
		LastUpdateYear = 0

		''' <summary>
		''' Weather Data Last Update Month (1-12).
		''' </summary>
		LastUpdateMonth = 1

		''' <summary>
		''' Weather Data Last Update Day (1-31).
		''' </summary>
		LastUpdateDay = 2

		''' <summary>
		''' Weather Data Last Update Hour (0-23).
		''' </summary>
		LastUpdateHour = 3

		''' <summary>
		''' Weather Data Last Update Minute (0-59).
		''' </summary>
		LastUpdateMinute = 4

		''' <summary>
		''' Weather Data Last Update Second (0-59).
		''' </summary>
		LastUpdateSecond = 5

		''' <summary>
		''' Weather Data Date Year (1900 + value).
		''' </summary>
		DateYear = 6

		''' <summary>
		''' Weather Data Date Month (1-12).
		''' </summary>
		DateMonth = 7

		''' <summary>
		''' Weather Data Day (1-31).
		''' </summary>
		DateDay = 8

		''' <summary>
		''' Weather Data Sunrise Update Hour (0-23).
		''' </summary>
		SunriseHour = 9

		''' <summary>
		''' Weather Data Sunrise Update Minute (0-59).
		''' </summary>
		SunriseMinute = 10

		''' <summary>
		''' Weather Data Sunrise Update Second (0-59).
		''' </summary>
		SunriseSecond = 11

		''' <summary>
		''' Weather Data Sunset Update Hour (0-23).
		''' </summary>
		SunsetHour = 12

		''' <summary>
		''' Weather Data Sunset Update Minute (0-59).
		''' </summary>
		SunsetMinute = 13

		''' <summary>
		''' Weather Data Sunset Update Second (0-59).
		''' </summary>
		SunsetSecond = 14

		''' <summary>
		''' Weather Data Summary Code (0-41).
		''' </summary>
		Summary = 15

		''' <summary>
		''' Weather Data Temperature (°C).
		''' </summary>
		Temperature = 16

		''' <summary>
		''' Weather Data Lowest Temperature (°C).
		''' </summary>
		TemperatureLow = 17

		''' <summary>
		''' Weather Data Highest Temperature (°C).
		''' </summary>
		TemperatureHigh = 18

		''' <summary>
		''' Weather Data Humidity (%).
		''' </summary>
		Humidity = 19

		''' <summary>
		''' Weather Data Atmospheric Pressure (hPa).
		''' </summary>
		Pressure = 20

		''' <summary>
		''' Weather Data Dew Point (°C).
		''' </summary>
		DewPoint = 21

		''' <summary>
		''' Weather Data Precipitation Chance (%).
		''' </summary>
		PrecipitationChance = 22

		''' <summary>
		''' Weather Data Wind Direction (°).
		''' </summary>
		WindDirection = 23

		''' <summary>
		''' Weather Data Wind Speed.
		''' </summary>
		WindSpeed = 24

		''' <summary>
		''' Weather Data Wind Gust Speed.
		''' </summary>
		WindGust = 25

		''' <summary>
		''' Weather Data Wind Chill (°C).
		''' </summary>
		WindChill = 26


	End Enum
End Namespace
