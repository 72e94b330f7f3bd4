Imports ASFrame.Extensions
