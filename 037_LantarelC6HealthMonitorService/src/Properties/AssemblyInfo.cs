// The tests reach the engine's internal classes (HMDelayedAlarm, DasHealthStateData, HMMain's checks).
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("LantarelC6HealthMonitor.Tests")]
